Namespace RF_and_Power_Pin_Exit_Configuration
Partial Public Class Main_Form
    ''' <summary>
    ''' Starts the interactive pick (Create Shape Interactively): reads the saved settings for the
    ''' shape, starts the host's mouse command with cmd_OnMouseClk, cmd_OnMouseMove and
    ''' cmd_onterminate attached, and prompts for the pin. The first click then looks for the pin.
    ''' </summary>
    Public Sub compute_radius()

        get_parameters()

        mouse_ctr = 0

        ActiveCommand = gui.RegisterCommand("RF and Power Pin Exit")
        AddHandler ActiveCommand.OnMouseClk, AddressOf cmd_OnMouseClk
        AddHandler ActiveCommand.OnMouseMove, AddressOf cmd_OnMouseMove
        AddHandler ActiveCommand.OnTerminate, AddressOf cmd_onterminate

        gui.StatusBarText("CLICK ON THE PIN YOU WANT THE PIN EXIT SHAPE TO START FROM", MGCPCB.EPcbStatusField.epcbStatusFieldPrompt)

    End Sub
End Class
End Namespace
