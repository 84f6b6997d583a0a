' Stands in for the PCB host's DisplayControl (MGCPCB): keeps the display settings it is given and
' draws nothing.
Namespace MGCPCB
    Partial Public Class DisplayControl
        Public ReadOnly Settings As New Dictionary(Of String, Object)

        Public Property UserLayer(name As String) As Boolean
            Get
                Return Settings.ContainsKey("UserLayer:" & name) AndAlso CBool(Settings("UserLayer:" & name))
            End Get
            Set(value As Boolean)
                Settings("UserLayer:" & name) = value
            End Set
        End Property
    End Class
End Namespace
