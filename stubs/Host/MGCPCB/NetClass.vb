' Stands in for the PCB host's NetClass (MGCPCB). nc(start, end, via) gives the via padstack of
' the layer span: the named padstack, or for "(Master)" the span's via of its "layerrange" line.
Namespace MGCPCB
    Partial Public Class NetClass
        Friend ReadOnly D As StandIn.Design
        Public ReadOnly Property Name As String

        Public Sub New(d As StandIn.Design, name As String)
            Me.D = d
            Me.Name = name
        End Sub

        Default Public ReadOnly Property Item(startLayer As Integer, endLayer As Integer, Optional viaName As String = "(Master)") As Padstack
            Get
                Dim psName = viaName
                If viaName = "(Master)" OrElse viaName = "" Then
                    Dim lr = D.OfKind("layerrange").FirstOrDefault(Function(i) CInt(i.Num("start")) = startLayer AndAlso CInt(i.Num("end")) = endLayer)
                    If lr Is Nothing Then lr = D.OfKind("layerrange").FirstOrDefault()
                    If lr Is Nothing Then Return Nothing
                    psName = lr.Str("via")
                End If
                Dim def = D.Find("padstack", psName)
                If def Is Nothing Then Return Nothing
                Return New Padstack(def, startLayer, endLayer)
            End Get
        End Property
    End Class
End Namespace
