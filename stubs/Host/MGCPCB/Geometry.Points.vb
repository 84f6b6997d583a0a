' Stands in for the PCB host's Geometry (MGCPCB), continued: Points, the point array under the
' name the code reads it by.
Namespace MGCPCB
    Partial Public Class Geometry
        Public ReadOnly Property Points(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property
    End Class
End Namespace
