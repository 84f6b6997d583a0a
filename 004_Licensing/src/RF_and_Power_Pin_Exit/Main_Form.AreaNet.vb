' Sets every selected conductive area's net to a selected pin's net in the active PCB document.
Imports MGCPCB


Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
    Inherits Form

    Public Sub make_conductive_area_net_match_pin_net()
        Dim myConductiveAreas As ConductiveAreas
        Dim myPins As Pins
        Dim myPin As Pin
        Dim CondArea As ConductiveArea
        Dim myNet As Net

        myConductiveAreas = pcbApplication.ActiveDocument.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectionSelected)
        myPins = pcbApplication.ActiveDocument.Pins(MGCPCB.EPcbSelectionType.epcbSelectionSelected)
        ' Each pin overwrites the net on all areas, so the last selected pin's net wins; with no
        ' pins selected nothing changes.
        For Each myPin In myPins
            myNet = myPin.Net
            For Each CondArea In myConductiveAreas
                Try
                    ' A failure shows a message, then the next area is tried.
                    CondArea.Net = myNet
                Catch ex As Exception
                    MsgBox("Something went wrong!")
                End Try
            Next CondArea
        Next myPin
    End Sub
End Class
End Namespace
