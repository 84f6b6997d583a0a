' Stands in for the PCB host's Utility (MGCPCB), continued: empty collections to fill.
Namespace MGCPCB
    Partial Public Class Utility
        Public Function NewComponents() As Components
            Return New Components()
        End Function

        Public Function NewLayerObjects() As LayerObjects
            Return New LayerObjects()
        End Function
    End Class
End Namespace
