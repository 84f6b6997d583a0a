' Stands in for the PCB host's SetupParameter (MGCPCB): the setup unit (the design file's unit)
' and user layer creation.
Namespace MGCPCB
    Partial Public Class SetupParameter
        Friend ReadOnly D As StandIn.Design

        Public Sub New(d As StandIn.Design)
            Me.D = d
        End Sub

        Public ReadOnly Property Unit As EPcbUnit
            Get
                Return CType(D.Unit, EPcbUnit)
            End Get
        End Property

        Public Function PutUserLayer(name As String) As UserLayer
            Dim it = D.Find("userlayer", name)
            If it Is Nothing Then
                it = New StandIn.Item("userlayer")
                it.Attrs("name") = name
                D.Add(it)
            End If
            Return CType(StandIn.Design.Wrap(it), UserLayer)
        End Function
    End Class
End Namespace
