' Stands in for the PCB host's FabricationLayerGfx (MGCPCB), continued: its owning component
' (comp = refdes) and an id.
Namespace MGCPCB
    Partial Public Class FabricationLayerGfx
        Public ReadOnly Property UniqueId As String
            Get
                Return "fabgfx:" & Runtime.CompilerServices.RuntimeHelpers.GetHashCode(Data)
            End Get
        End Property

        Public ReadOnly Property Component As Component
            Get
                Dim c = Data.Str("comp")
                If c = "" Then Return Nothing
                Return CType(StandIn.Design.Wrap(Design.Items.FirstOrDefault(Function(i) i.Kind = "component" AndAlso i.Str("refdes") = c)), Component)
            End Get
        End Property
    End Class
End Namespace
