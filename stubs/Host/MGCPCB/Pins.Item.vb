' Stands in for the PCB host's Pins collection (MGCPCB), continued: Item with a string takes the
' pin of that name (pin names are mostly numbers: "1" is the pin named 1, not position 1).
Namespace MGCPCB
    Partial Public Class Pins
        Default Public Shadows ReadOnly Property Item(index As Object) As Pin
            Get
                If TypeOf index Is String Then Return Me.Cast(Of Pin)().FirstOrDefault(Function(p) p.Name = CStr(index))
                Return MyBase.Item(index)
            End Get
        End Property
    End Class
End Namespace
