''' <summary>The licensing library's own dialog, opened by LicenseClient.Activate for a client without a licence.</summary>
Public Class ActivationFormTests
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(RF_and_Power_Pin_Exit.Main_Form).Assembly

    <Fact>
    Public Sub Activate_ShowsStatusKeyEntryAndMachineId_AndRefuses()
        ' A client with a public key that holds no real key (the program's own key is read from the hidden table).
        Dim client As Object = Activator.CreateInstance(Prog.GetType("Licensing.LicenseClient"), Convert.ToBase64String(New Byte() {1, 32, 0, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41}))
        Dim dialog As Object = Activator.CreateInstance(Prog.GetType("Licensing.ActivationForm"), client)
        dialog.ProductTitle = "RF Pin Exit"
        dialog.ShowMachineIdButton = True
        Dim keyFile = Path.GetTempFileName()
        File.WriteAllText(keyFile, "KEY FROM FILE")
        Dim seen As New List(Of String)
        ' Answer None: the dialog's own handlers set its result.
        Using w As New ModalWatcher With {.Answer = DialogResult.None}
            w.OnDialog = Sub(f)
                             Dim text = Function(n As String) CType(Field(f, n), Control).Text
                             Dim page = Function() String.Join(",", {"pnlChoices", "pnlEnterKey", "pnlSuccess", "pnlMachineId"}.Where(Function(p) CType(Field(f, p), Control).Visible))
                             Dim click = Sub(handler As String) Run(f, handler, f, EventArgs.Empty)
                             Try
                                 seen.Add(f.Text & "|" & page() & "|" & text("lblTitle") & "|" & text("lblStatus") & "|" & CType(Field(f, "OkButton"), Button).Enabled)
                                 click("btnEnterKey_Click")
                                 click("btnActivate_Click")
                                 seen.Add(page() & "|" & text("lblKeyError") & "|" & CType(Field(f, "lblKeyError"), Control).Visible)
                                 Clipboard.SetText("PASTED KEY")
                                 click("btnPaste_Click")
                                 seen.Add(text("txtKey"))
                                 ' The file dialog: its name typed, Open pressed (a second watcher: a timer does not fire inside its own tick).
                                 Using fw As New ModalWatcher
                                     fw.OnDialog = Sub(d)
                                                       CType(Field(Field(d, "owner"), "fileNameComboBox"), ComboBox).Text = keyFile
                                                       CType(Field(Field(d, "owner"), "openSaveButton"), Button).PerformClick()
                                                   End Sub
                                     click("btnLoadFile_Click")
                                 End Using
                                 seen.Add(text("txtKey"))
                                 click("btnActivate_Click")
                                 seen.Add(text("lblKeyError").Contains("NotActivated").ToString())
                                 click("btnShowMachineId_Click")
                                 click("btnCopyMachineId_Click")
                                 seen.Add(page() & "|" & text("txtMachineId") & "|" & Clipboard.GetText())
                                 click("btnMachineIdBack_Click")
                                 seen.Add(page())
                                 click("btnBack_Click")
                                 seen.Add(page())
                                 click("btnExit_Click")
                             Catch ex As Exception
                                 seen.Add(ex.ToString()) ' the watcher still closes the dialog
                             End Try
                         End Sub
            Assert.False(CBool(client.Activate(dialog)))
        End Using
        Dim id = CStr(client.GetMachineId())
        ' Texts read from the hidden table stay empty. The key goes to Activate2, which refuses it before any request
        ' (its serial separators are read from the hidden table); the dialog shows the status that stays NotActivated.
        Assert.Equal({"RF Pin Exit|pnlChoices|RF Pin Exit||False", "pnlEnterKey||True", "PASTED KEY", "KEY FROM FILE", "True",
                      "pnlMachineId|" & id & "|" & id, "pnlEnterKey", "pnlChoices"}, seen.ToArray())
        Assert.NotEqual("", id)
        ' Exit ends it with Cancel; Close (on the success page, or the title bar box) with OK, yet it still refuses.
        Assert.Equal(DialogResult.Cancel, CType(dialog.DialogResult, DialogResult))
        Using w As New ModalWatcher With {.Answer = DialogResult.None}
            w.OnDialog = Sub(f)
                             seen.Add(CType(Field(f, "txtKey"), Control).Text)
                             Run(f, "CloseButton_Click", f, EventArgs.Empty)
                             seen.Add(f.DialogResult.ToString())
                         End Sub
            Assert.False(CBool(client.Activate("GIVEN KEY", "")))
        End Using
        Assert.Equal({"GIVEN KEY", "OK"}, seen.Skip(8).ToArray())
        Assert.False(CBool(client.Validate()))
    End Sub
End Class
