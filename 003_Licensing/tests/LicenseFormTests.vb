''' <summary>The licensing library's own dialog, opened by ActivationRecord.Validate for a record without a licence.</summary>
Public Class LicenseFormTests
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(place_designators.Main_Form).Assembly

    <Fact>
    Public Sub Validate_ShowsStatusKeyEntryAndMachineId_AndRefuses()
        ' A record for a licence text that does not verify, with an activation code that holds no key.
        Dim record As Object = Activator.CreateInstance(Prog.GetType("Licensing.ActivationRecord"), "QUJDREVGR0g=", Convert.ToBase64String(New Byte() {1, 32, 0, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41}))
        Dim dialog As Object = Activator.CreateInstance(Prog.GetType("Licensing.LicenseForm"), record)
        dialog.HolderName = "Sample Org"
        dialog.AllowKeyEntry = True
        Dim keyFile = Path.GetTempFileName()
        File.WriteAllText(keyFile, "KEY FROM FILE")
        Dim seen As New List(Of String)
        ' Answer None: the dialog's own handlers set its result.
        Using w As New ModalWatcher With {.Answer = DialogResult.None}
            w.OnDialog = Sub(f)
                             Dim text = Function(n As String) CType(Field(f, n), Control).Text
                             Dim page = Function() String.Join(",", {"LicensePanel", "KeyEntryPanel", "NotFoundPanel", "MachineIdPanel"}.Where(Function(p) CType(Field(f, p), Control).Visible))
                             Dim click = Sub(handler As String) Run(f, handler, f, EventArgs.Empty)
                             Try
                                 seen.Add(f.Text & "|" & page() & "|" & text("LicenseStatusLabel") & "|" & CType(Field(f, "ContinueButton"), Button).Enabled)
                                 click("ChangePasswordButton_Click")
                                 click("ValidateButton_Click")
                                 seen.Add(page() & "|" & text("KeyMessageLabel"))
                                 Clipboard.SetText("PASTED KEY")
                                 click("PasteButton_Click")
                                 seen.Add(text("KeyTextBox"))
                                 ' The file dialog: its name typed, Open pressed (a second watcher: a timer does not fire inside its own tick).
                                 Using fw As New ModalWatcher
                                     fw.OnDialog = Sub(d)
                                                       CType(Field(Field(d, "owner"), "fileNameComboBox"), ComboBox).Text = keyFile
                                                       CType(Field(Field(d, "owner"), "openSaveButton"), Button).PerformClick()
                                                   End Sub
                                     click("LoadFileButton_Click")
                                 End Using
                                 seen.Add(text("KeyTextBox"))
                                 click("ValidateButton_Click")
                                 seen.Add(text("KeyMessageLabel").Split("."c)(0))
                                 click("ShowMachineIdButton_Click")
                                 click("CopyButton_Click")
                                 seen.Add(page() & "|" & text("MachineIdTextBox") & "|" & Clipboard.GetText())
                                 click("MachineIdContinueButton_Click")
                                 seen.Add(page())
                                 click("KeyEntryContinueButton_Click")
                                 seen.Add(page())
                                 click("ViewLogButton_Click")
                             Catch ex As Exception
                                 seen.Add(ex.ToString()) ' the watcher still closes the dialog
                             End Try
                         End Sub
            Assert.False(CBool(Run(record, "Validate", dialog)))
        End Using
        Dim id = CStr(record.GetMachineId())
        ' The key goes to FetchDescription, which refuses it before any request (its key separators are read from the
        ' hidden table), and the dialog shows the refusal.
        Assert.Equal({"Sample Org|LicensePanel|<ERROR> The license is not valid or has expired.  Please contact the IRB office. (code#Flag2)|False",
                      "KeyEntryPanel|Some text needs to be entered first.", "PASTED KEY", "KEY FROM FILE",
                      "The license was recognized in that it properly matches the email and password used to set it",
                      "MachineIdPanel|" & id & "|" & id, "KeyEntryPanel", "LicensePanel"}, seen.ToArray())
        Assert.NotEqual("", id)
        ' Exit (View Log File) ends it with Cancel; Close (Continue on the not found page, or the title bar box) with OK, yet it still refuses.
        Assert.Equal(DialogResult.Cancel, CType(dialog.DialogResult, DialogResult))
        Using w As New ModalWatcher With {.Answer = DialogResult.None}
            w.OnDialog = Sub(f)
                             Run(f, "DetailsCloseButton_Click", f, EventArgs.Empty)
                             seen.Add(f.DialogResult.ToString())
                         End Sub
            Assert.False(CBool(Run(record, "Validate", "Sample Org", "http://localhost/")))
        End Using
        Assert.Equal("OK", seen.Last())
        Assert.False(CBool(record.CheckLicense()))
    End Sub
End Class
