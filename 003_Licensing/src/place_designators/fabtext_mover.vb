' Applies each queued item to its fabrication text inside one document transaction, moving it and
' then setting its height and width.
Imports MGCPCB

Namespace place_designators
Public Class fabtext_mover
    Private myList As List(Of fabtext_move_item)

    Sub New(inputlist As List(Of fabtext_move_item))
        myList = inputlist
    End Sub

    Public Sub move()
        Dim trnstartst = Licensing.CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone)

        ' If the transaction does not start, no text is changed.
        If trnstartst Then
            For Each myitem In myList
                Dim myFabText = myitem.ftxt

                myFabText.Move(myitem.x, myitem.y)
                ' Height and width are set in the document's current unit, so item values must be
                ' in that unit.
                myFabText.Format.Height(EPcbUnit.epcbUnitCurrent) = myitem.ht
                myFabText.Format.Width(EPcbUnit.epcbUnitCurrent) = myitem.w

            Next
            Dim trnendst = Licensing.CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
End Class


End Namespace
