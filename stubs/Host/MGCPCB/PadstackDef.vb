' Stands in for the PCB host's PadstackDef (MGCPCB): a padstack definition (declared by the code).
Namespace MGCPCB
    Partial Public Class PadstackDef
        Public Property Name As String
    End Class
End Namespace
