' Stands in for the PCB host's Gui (MGCPCB), continued: the active edit mode (kept).
Namespace MGCPCB
    Partial Public Class Gui
        Private Shared _mode As EPcbMode

        Public Property ActiveMode As EPcbMode
            Get
                Return _mode
            End Get
            Set(value As EPcbMode)
                _mode = value
            End Set
        End Property
    End Class
End Namespace
