' Part of the host stand-in's design model (see Design.vb): unit conversion.
Namespace StandIn
    Public Module Units
        ''' <summary>Nanometres per unit (EPcbUnit and EMaskEngineUnit share these numbers).</summary>
        Public Function NmPer(unit As Integer) As Double
            Select Case unit
                Case 1 : Return 25400.0          ' mils
                Case 2 : Return 25400000.0       ' inch
                Case 3 : Return 1000000.0        ' mm
                Case 4 : Return 1000.0           ' um
                Case Else : Return 1.0           ' database: nm
            End Select
        End Function

        Public Function Convert(value As Double, fromUnit As Integer, toUnit As Integer) As Double
            If fromUnit = toUnit Then Return value
            Return value * NmPer(fromUnit) / NmPer(toUnit)
        End Function

        Public Function UnitName(unit As Integer) As String
            Return {"current", "mils", "inch", "mm", "um", "nm"}(unit)
        End Function

        Public Function UnitFromName(name As String) As Integer
            Select Case name.ToLowerInvariant()
                Case "mils", "mil", "th" : Return 1
                Case "inch", "in" : Return 2
                Case "mm" : Return 3
                Case "um" : Return 4
                Case Else : Return 5
            End Select
        End Function
    End Module
End Namespace
