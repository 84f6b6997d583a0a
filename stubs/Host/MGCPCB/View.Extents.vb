' Stands in for the PCB host's View (MGCPCB), continued: the extents it is zoomed to (kept, in the
' file unit: minx, miny, maxx, maxy).
Namespace MGCPCB
    Partial Public Class View
        Public Extents As Double()

        Public Sub SetExtentsEx(x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional bRedraw As Boolean = True, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent)
            Dim d = StandIn.Design.Current
            Extents = {d.FromUser(x1, eUnit), d.FromUser(y1, eUnit), d.FromUser(x2, eUnit), d.FromUser(y2, eUnit)}
        End Sub

        ''' <summary>Zooms to the board outline's box.</summary>
        Public Sub SetExtentsToBoard()
            Dim b = StandIn.Design.Current.OfKind("boardoutline").Select(Function(i) i.Bounds()).FirstOrDefault()
            If b IsNot Nothing Then Extents = b
        End Sub
    End Class
End Namespace
