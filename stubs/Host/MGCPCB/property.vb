' Stands in for the PCB host's property (MGCPCB): one user property of a design object.
Namespace MGCPCB
    Partial Public Class [property]
        Friend ReadOnly Owner As StandIn.Item
        Public ReadOnly Property Name As String

        Public Sub New(owner As StandIn.Item, name As String)
            Me.Owner = owner
            Me.Name = name
        End Sub

        Public Property Value As Object
            Get
                Dim v As String = Nothing
                Return If(Owner.Props.TryGetValue(Name, v), v, Nothing)
            End Get
            Set(value As Object)
                Owner.Props(Name) = CStr(value)
            End Set
        End Property

        Public Sub Delete()
            Owner.Props.Remove(Name)
        End Sub
    End Class
End Namespace
