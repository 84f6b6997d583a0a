' Stands in for the PCB host's net class rules (MGCPCB), continued: IMGCPCBNetClass, whose default
' member nc(layer, scheme, unit) gives the net class's trace width on a layer. The widths are a
' "netclass" line of the design: name, width (every layer), width.N (layer N). The stand-in holds
' one rule scheme, so the scheme name ("(Master)") picks nothing.
Namespace MGCPCB
    Public Interface IMGCPCBNetClass
        Default ReadOnly Property TraceWidth(layer As Integer, scheme As String, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
    End Interface

    Partial Public Class NetClass
        Implements IMGCPCBNetClass

        Private ReadOnly Property INetClass_TraceWidth(layer As Integer, scheme As String, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBNetClass.TraceWidth
            Get
                Dim nc = D.Find("netclass", Name)
                If nc Is Nothing Then Return 0
                Return D.ToUser(nc.Num("width." & layer, nc.Num("width")), eUnit)
            End Get
        End Property
    End Class
End Namespace
