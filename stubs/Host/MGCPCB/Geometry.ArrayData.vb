' Stands in for the PCB host's Geometry (MGCPCB), continued: ArrayData, the point array under
' another name the code reads it by.
Namespace MGCPCB
    Partial Public Class Geometry
        Public ReadOnly Property ArrayData(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property
    End Class
End Namespace
