' Stands in for the PCB host's DisplayControl (MGCPCB), continued: the named display options and
' visibilities, and the global display control; kept, nothing drawn.
Namespace MGCPCB
    Partial Public Class DisplayControl
        Public Property [Option](name As String) As EPcbGraphicsItemState
            Get
                Dim v As Object = Nothing
                Return If(Settings.TryGetValue("Option:" & name, v), CType(v, EPcbGraphicsItemState), EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled)
            End Get
            Set(value As EPcbGraphicsItemState)
                Settings("Option:" & name) = value
            End Set
        End Property

        Public Property Visible(name As String) As EPcbGraphicsItemState
            Get
                Dim v As Object = Nothing
                Return If(Settings.TryGetValue("Visible:" & name, v), CType(v, EPcbGraphicsItemState), EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled)
            End Get
            Set(value As EPcbGraphicsItemState)
                Settings("Visible:" & name) = value
            End Set
        End Property

        Public ReadOnly Property [Global] As New GlobalDisplayControl
    End Class

    ''' <summary>Stands in for the PCB host's GlobalDisplayControl (MGCPCB): keeps its settings.</summary>
    Partial Public Class GlobalDisplayControl
        Public ReadOnly Settings As New Dictionary(Of String, Object)
    End Class
End Namespace
