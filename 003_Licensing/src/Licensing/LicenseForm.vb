' A Windows Forms dialog that shows the state of an ActivationRecord and lets the user load, paste
' and validate a replacement license key. CheckLicense is the entry point: in Forward mode, when
' the record needs no activation and expiry isn't watched, it returns True without showing
' anything; otherwise it shows the form modally and re-checks whatever License holds afterwards.
' Inside the form, one panel of four is visible at a time through ShowPanel, which rebuilds the
' left status bars and refills the chosen panel's text on each switch. The Load handler must run
' before any ShowPanel call because it builds the panel list. A successful validation swaps the
' License field for a new record.
Imports System.ComponentModel
Imports System.IO

Namespace Licensing
Friend Class LicenseForm

    Private _holderName As String
    ''' <summary>
    ''' Forward makes Load open on the license panel and lets CheckLicense skip the dialog; any
    ''' other value opens on key entry.
    ''' </summary>
    Private _mode As Direction
    Private _allowKeyEntry As Boolean
    ''' <summary>
    ''' When True, the license's expiry date counts in the status bars and in CheckLicense, and
    ''' Flag4 joins the expected status mask.
    ''' </summary>
    Friend IsExpiryEnabled As Boolean
    ''' <summary>
    ''' Replaced by ValidateButton_Click when a key validates with no status flags; CheckLicense
    ''' compares this field against the record it started with.
    ''' </summary>
    Friend License As ActivationRecord
    ''' <summary>
    ''' Filled only in LicenseForm_Load; ShowPanel loops over it, so a ShowPanel call before Load
    ''' throws NullReferenceException.
    ''' </summary>
    Private _panels() As Panel
    ''' <summary>
    ''' Set only by ViewLogButton_Click, so the Closing handler leaves DialogResult alone for that
    ''' one close path.
    ''' </summary>
    Private _cancelRequested As Boolean
    Private _helpUrl As String = "https://licensing.example"

    Friend Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal license As ActivationRecord)
        Me.New()
        Me.License = license
    End Sub

    Public Property HolderName() As String
        Get
            Return Me._holderName
        End Get
        Set(ByVal value As String)
            Me._holderName = value
        End Set
    End Property

    Public Property Mode() As Direction
        Get
            Return Me._mode
        End Get
        Set(ByVal value As Direction)
            Me._mode = value
        End Set
    End Property

    Public Property AllowKeyEntry() As Boolean
        Get
            Return Me._allowKeyEntry
        End Get
        Set(ByVal value As Boolean)
            Me._allowKeyEntry = value
        End Set
    End Property

    Public Property HelpUrl() As String
        Get
            Return Me._helpUrl
        End Get
        Set(ByVal value As String)
            Me._helpUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps the public IsExpiryEnabled field, so both names read and write the same value.
    ''' </summary>
    Public Property ExpiryEnabled() As Boolean
        Get
            Return Me.IsExpiryEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.IsExpiryEnabled = value
        End Set
    End Property

    Private Sub ChangePasswordButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowPanel(Me.KeyEntryPanel)
    End Sub

    ''' <summary>
    ''' Order matters: the status panel is rebuilt first, every panel is hidden and undocked so only
    ''' one stays Fill-docked, the target panel's text is filled, then it is shown and docked, and
    ''' PerformLayout applies the new dock at once.
    ''' </summary>
    Private Sub ShowPanel(ByVal panel As Panel)

        Me.UpdateStatusPanel()

        ' hide all panels
        For Each other As Panel In Me._panels
            other.Visible = False
            other.Dock = DockStyle.None
        Next

        If panel Is Me.LicensePanel Then
            Me.PrepareLicensePanel()
        ElseIf panel Is Me.KeyEntryPanel Then
            Me.PrepareKeyEntryPanel()
        ElseIf panel Is Me.NotFoundPanel Then
            Me.PrepareNotFoundPanel()
        ElseIf panel Is Me.MachineIdPanel Then
            Me.PrepareMachineIdPanel()
        End If

        panel.Visible = True
        panel.Dock = DockStyle.Fill

        Me.PerformLayout()
    End Sub

    Private Sub PrepareMachineIdPanel()
        Me.MachineIdTextBox.Text = Me.License.GetMachineId()
    End Sub

    Private Sub PrepareLicensePanel()
        Me.LicenseHeadingLabel.Text = "License for " & Me._holderName & "."

        Me.PasswordInfoLabel.Text = _
            String.Format("You can change the password on your license.  You will need to enter the current password you use to open your " & _
            "{0} logs to do this.  ", Me._holderName)

        Me.SettingsInfoLabel.Text = _
            String.Format("These settings are one time only.  If you want to change your email address or reset the password for " & _
            "viewing the {0} logs you will need to request a new license file.  (Also if the license file becomes scrambled the " & _
            "program will sometimes change these settings to prevent the log file from being opened, this is standard behavior.)", Me._holderName)

        Me.NewKeyInfoLabel.Text = _
            String.Format("Use this screen to specify a new license key for {0}.  This comes in the form of a ", Me._holderName) + _
            "text file you can open in any text editor.  Note that these are time limited licenses and you have to request a new license at " & _
            "set intervals.  Unless you want to purchase a floating license that can be moved between computers you will need one license " & _
            "for each computer you want to run this on.  (Well, for secondary computers where that computer simply accesses the file on " & _
            "a primary computer you would not need a license.)"

        ' The license counts as bad if its own check fails, if IsUnlocked is True, or if Expires
        ' is past, and this test of Expires applies even when IsExpiryEnabled is False.
        If Not Me.License.CheckLicense() OrElse Me.License.IsUnlocked() _
        OrElse DateTime.Now > Me.License.Expires Then

            ' license invalid or expired
            Dim knownStatus = ExportOptions.Flag7 Or ExportOptions.Flag8 _
                    Or ExportOptions.Flag9

            If Me.IsExpiryEnabled Then
                knownStatus = knownStatus Or ExportOptions.Flag4
            End If
            ' Any status bit outside the mask adds the code to the message: a status of Flag7
            ' alone gives the plain text, while one that also carries Flag4 shows the code
            ' whenever expiry is off, because Flag4 is then outside the mask.
            If (CInt(Me.License.Status) And Not CInt(knownStatus)) <> 0 Then
                Me.LicenseStatusLabel.Text = _
                        String.Format("<ERROR> The license is not valid or has expired.  Please contact the IRB office. (code#{0})", Me.License.Status)
            Else
                Me.LicenseStatusLabel.Text = "<ERROR> The license is not valid or has expired.  Please contact the IRB office."
            End If
            Me.LicenseStatusLabel.ForeColor = Color.Red
            ' The continue button stays disabled while this license is invalid.
            Me.ContinueButton.Enabled = False
        Else
            Me.LicenseStatusLabel.Text = "Your license is valid.  You are licensed to use this program on " & Me._holderName & "."
        End If
    End Sub

    Private Sub PrepareKeyEntryPanel()
        Me.KeyPromptLabel.Text = "Enter the license key sent to you by the IRB, it should be licensed to " & Me._holderName & " and contain something like:"
        Me.KeyMessageLabel.Visible = False
        ' The button to reach the machine-id panel appears only when AllowKeyEntry is set.
        Me.ShowMachineIdButton.Visible = Me._allowKeyEntry
    End Sub

    Private Sub PrepareNotFoundPanel()
        Me.NotFoundHeadingLabel.Text = "Your license to run " & Me._holderName & " wasn't found."
        ' On this panel License.Name carries the error text; when it is empty the message label is
        ' hidden.
        If Not IsEmpty(Me.License.Name) Then
            Me.NotFoundMessageLabel.Text = "The error we encountered was:  " & Me.License.Name
            Me.NotFoundMessageLabel.Visible = True
        Else
            Me.NotFoundMessageLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The status panel is hidden under the same condition CheckLicense uses to skip the dialog,
    ''' and also when LicensedTo is Nothing or empty; otherwise its controls are cleared and one bar
    ''' is added for each limit the license carries.
    ''' </summary>
    Private Sub UpdateStatusPanel()
        ' left panel only viewable if the license is valid
        If Me.License.LicensedTo Is Nothing OrElse Me.License.LicensedTo = String.Empty _
        OrElse (Not Me.License.RequiresActivation() AndAlso (Not Me.IsExpiryEnabled OrElse Not Me.License.HasExpiry2)) Then
            Me.StatusPanel.Visible = False
            Return
        End If
        Me.StatusPanel.Visible = True
        Me.StatusPanel.Controls.Clear()

        If Me.IsExpiryEnabled Then
            If Me.License.HasExpiry2 Then
                ' Only the date parts are subtracted, so the time of day doesn't matter: expiring
                ' on Friday when today is Wednesday gives 2 days, and a past date is clamped to 0.
                Dim span As TimeSpan = Me.License.Expires.Date - DateTime.Now.Date
                Dim daysLeft As Int32 = span.Days
                If daysLeft < 0 Then
                    daysLeft = 0
                End If
                Dim caption As [String] = [String].Format("{0} (try again in {1} days)", Me.License.Expires.ToString("ddd, MMM d"), daysLeft)
                ' The bar's maximum is the number of days from Created to Expires, clamped at 0 if
                ' Created is later.
                Dim totalDays = (Me.License.Expires.Date - Me.License.Created.Date).Days
                If totalDays < 0 Then
                    totalDays = 0
                End If
                Dim progress As New LabeledProgressControl(caption, daysLeft, totalDays)

                Me.StatusPanel.Controls.Add(progress)
                progress.Dock = DockStyle.Top
            End If
        End If
        If Me.License.HasAbsolute Then
            ' Minutes left are AbsoluteMinutes minus QuotaReserved, and any value not below zero
            ' gets one added: 60 with 10 reserved shows "51 of 60".
            Dim remaining As Int32 = Me.License.AbsoluteMinutes - Me.License.QuotaReserved
            If remaining < 0 Then
                remaining = 0
            Else
                remaining += 1
            End If
            Dim caption As [String] = [String].Format("{0} of {1}", remaining, Me.License.AbsoluteMinutes)
            Dim progress As New LabeledProgressControl(caption, remaining, Me.License.AbsoluteMinutes)

            Me.StatusPanel.Controls.Add(progress)
            progress.Dock = DockStyle.Top
        End If
        If Me.License.HasCooldown Then

            ' Unlike the absolute bar, one is added only while the value is below the maximum: 30
            ' minutes with 0 committed stays "30 of 30", and with 5 committed it shows "26 of 30".
            Dim remaining As Int32 = Me.License.CooldownMinutes - Me.License.QuotaCommitted
            If remaining < 0 Then
                remaining = 0
            ElseIf remaining < Me.License.CooldownMinutes Then
                remaining += 1
            End If
            Dim caption As [String] = [String].Format("{0} of {1}", remaining, Me.License.CooldownMinutes)
            Dim progress As New LabeledProgressControl(caption, remaining, Me.License.CooldownMinutes)

            Me.StatusPanel.Controls.Add(progress)
            progress.Dock = DockStyle.Top
        End If
        If Me.License.IsDeleted Then
            ' Same counting rule as the cooldown bar, applied to Limit minus Offset and shown only
            ' when IsDeleted is True.
            Dim remaining As Int32 = Me.License.Limit - Me.License.Offset
            If remaining < 0 Then
                remaining = 0
            ElseIf remaining < Me.License.Limit Then
                remaining += 1
            End If
            Dim caption As [String] = [String].Format("{0} of {1}", remaining, Me.License.Limit)
            Dim progress As New LabeledProgressControl(caption, remaining, Me.License.Limit)

            Me.StatusPanel.Controls.Add(progress)
            progress.Dock = DockStyle.Top
        End If
    End Sub

    Private Sub LicenseForm_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' The window is sized to hold the status panel and the license panel side by side, and
        ' that size becomes the minimum.
        Me.ClientSize = New Size(Me.StatusPanel.Width + Me.LicensePanel.Width, Me.LicensePanel.Height)
        Me.MinimumSize = Me.Size
        ' The list ShowPanel hides on every switch; a panel missing from it would stay visible
        ' beside the chosen one.
        Me._panels = New Panel() {Me.KeyEntryPanel, Me.LicensePanel, Me.NotFoundPanel, Me.MachineIdPanel}

        Me.Text = Me._holderName

        ' see if we should go to your license page or license validation screen
        If Me._mode = Direction.Forward Then
            Me.ShowPanel(Me.LicensePanel)
        Else
            Me.ShowPanel(Me.KeyEntryPanel)
        End If
    End Sub

    Private Sub LoadFileButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' open file and read
        Dim dialog As New OpenFileDialog
        ' Offers text files first, with an all-files choice as the fallback.
        dialog.Filter = "Text Files (*.txt)|*.txt|All files (*.*)|*.*"

        If dialog.ShowDialog(Me) = DialogResult.OK Then
            ' The whole file is read as text into the key box, and the Using block closes the file
            ' even if reading throws.
            Using reader = File.OpenText(dialog.FileName)
                Me.KeyTextBox.Text = reader.ReadToEnd()
            End Using
        End If
    End Sub

    Private Sub PasteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' go to clip board and set to the text
        Dim data As IDataObject = Clipboard.GetDataObject()

        ' TryCast gives Nothing when the clipboard data isn't a String, which leaves the key box
        ' empty.
        Me.KeyTextBox.Text = _
                 TryCast(data.GetData(DataFormats.Text, True), [String])
    End Sub

    Private Sub ValidateButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' verify that the license can be validated
        Try
            ' An empty key box only shows a prompt and returns, before any record is created.
            If IsEmpty(Me.KeyTextBox.Text) Then
                Me.KeyMessageLabel.Text = "Some text needs to be entered first."
                Me.KeyMessageLabel.Visible = True
                Return
            End If

            If (Not IsEmpty(Me.KeyTextBox.Text)) Then

                Me.KeyMessageLabel.Text = "Please wait, validating license..."

                ' Lets the "please wait" text repaint before the validation work blocks the UI
                ' thread.
                Application.DoEvents()
                ' create a new license object of the same type
                Dim candidate As ActivationRecord = _
                     TryCast(Activator.CreateInstance(Me.License.[GetType]()), ActivationRecord)

                ' initialize
                candidate.Kind = Me.License.Kind
                ' The candidate is a new instance of the current record's runtime type, made by
                ' Activator.CreateInstance, which needs a parameterless constructor. It is given
                ' the current record's kind, codes, assembly, machine id, email and file path, so
                ' the key is checked against the same settings.
                candidate.ActivationCode = Me.License.ActivationCode
                candidate.LicenseKey2 = Me.License.LicenseKey2
                candidate.SourceAssembly = Me.License.SourceAssembly
                candidate.MachineId2 = Me.License.MachineId2
                candidate.ContactEmail = Me.License.ContactEmail
                candidate.LicenseFilePath = Me.License.LicenseFilePath

                ' The key text goes to FetchDescription with an empty second argument. An Edit
                ' result reports a decryption problem and stops without swapping, and a Review
                ' result stores the key text as LicensedTo before the status check.
                Dim result As Licensing.Mode = candidate.FetchDescription(Me.KeyTextBox.Text, [String].Empty)

                If result = Licensing.Mode.Edit Then
                    Dim message As [String] = "The license was recognized in that it properly matches the email and password used to set it."

                    ' The message built here joins the stored Flag1 exception's message, or a
                    ' fallback, straight onto the fixed sentence.
                    Dim storedError As Exception = candidate.GetStoredException(ExportOptions.Flag1)
                    If storedError IsNot Nothing AndAlso Not IsEmpty(storedError.Message) Then
                        message &= storedError.Message
                    Else
                        message &= "Unknown problem occurred making the license decrypt."
                    End If
                    Me.KeyMessageLabel.Text = message
                    Me.KeyMessageLabel.Visible = True
                    Return

                ElseIf result = Licensing.Mode.Review Then

                    ' otherwise record license key in this class.
                    candidate.LicensedTo = Me.KeyTextBox.Text
                End If

                ' if we have no error then just load the new class, else show them the error
                If candidate.Status = ExportOptions.None Then
                    ' The swap happens only when Status is None; the old record's Dispose3 is
                    ' called before the field points at the candidate.
                    Me.License.Dispose3()
                    Me.License = candidate
                End If

                ' Any status flag keeps the old License and shows the flags together with the
                ' message of any exception stored for that status; a clean status moves on to the
                ' not-found panel.
                If candidate.Status <> ExportOptions.None Then
                    Dim problem As [String] = "There was a problem with your license, this could be intentional and was put there by the IRB for " + _
                        "your protection... OR there might be a problem with the way this program is interpreting the license.  In order to " + _
                        "protect your privacy the system will not record information about this problem.  Also, if you feel that this is an " + _
                        "error, please see the error message below and contact the IRB office:" + candidate.Status.ToString()

                    Dim statusError As Exception = candidate.GetStoredException(candidate.Status)
                    If statusError IsNot Nothing Then
                        problem &= "  Exception message:  " + statusError.Message
                    End If
                    Me.KeyMessageLabel.Text = ("There was a problem with your license: " + problem)
                    Me.KeyMessageLabel.Visible = True
                Else
                    ' (otherwise show next panel)
                    Me.ShowPanel(Me.NotFoundPanel)
                End If
            End If
        Catch ex As Exception
            ' Any exception from reading or validating is shown in the label as its type name and
            ' message rather than leaving the handler.
            Me.KeyMessageLabel.Text = ex.[GetType]().ToString() + ", " + ex.Message
            Me.KeyMessageLabel.Visible = True
        End Try
    End Sub

    Private Sub KeyEntryContinueButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.ShowPanel(Me.LicensePanel)
    End Sub

    Private Sub DetailsCloseButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' just close if we validate the license
        Me.Close()
    End Sub

    Private Sub ViewLogButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' close the form
        Me._cancelRequested = True
        ' Because _cancelRequested is set, the Closing handler skips setting OK, so CheckLicense
        ' can see a Cancel result and report failure.
        Me.Close()
    End Sub

    Private Sub AccountInfoButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' launch browser with the help page
        Try
            ' Errors from starting the help target are swallowed, so a failed launch leaves the
            ' form as it was.
            OpenTarget(Me._helpUrl)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every close except the view-log button reports OK, including the details close button and
    ''' the window's own close box.
    ''' </summary>
    Private Sub LicenseForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        If Not Me._cancelRequested Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub ShowMachineIdButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' show panel with the machine id
        Me.ShowPanel(Me.MachineIdPanel)
    End Sub

    Private Sub CopyButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' copy the text to the clipboard

        Dim data As New DataObject(DataFormats.Text, Me.MachineIdTextBox.Text)

        ' Puts the machine id on the clipboard as plain text.
        Clipboard.SetDataObject(data)
    End Sub

    Private Sub MachineIdContinueButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' return to the key entry panel
        Me.ShowPanel(Me.KeyEntryPanel)
    End Sub

    ''' <summary>
    ''' Nothing and zero length both count as empty, in this overload and in the String overload
    ''' below.
    ''' </summary>
    Friend Shared Function IsEmpty(ByVal value As Array) As Boolean
        Return value Is Nothing OrElse value.Length = 0
    End Function

    Friend Shared Function IsEmpty(ByVal value As [String]) As Boolean
        Return value Is Nothing OrElse value.Length = 0
    End Function

    ''' <summary>
    ''' Shell execution with the "open" verb hands the target, such as a web address, to its
    ''' registered handler in a maximized window; the returned process isn't used.
    ''' </summary>
    Friend Shared Sub OpenTarget(ByVal target As [String])
        Dim startInfo = New ProcessStartInfo(target, [String].Empty)
        startInfo.UseShellExecute = True
        startInfo.Verb = "open"
        startInfo.WindowStyle = ProcessWindowStyle.Maximized
        Dim started = Process.Start(startInfo)
    End Sub

    ''' <summary>
    ''' Returns True when no dialog is needed or when the license left in the form passes; on a
    ''' refusal the original record is refreshed unless it is unlocked.
    ''' </summary>
    Friend Function CheckLicense() As Boolean
        Dim current = Me.License
        If Me.Mode = Direction.Forward Then
            ' check to see if license expired or we aren't watching
            If Not current.RequiresActivation() Then
                ' Skips the dialog only in Forward mode, and only when activation isn't required
                ' and either expiry isn't enforced or the license has no expiry.
                If (Not Me.IsExpiryEnabled) OrElse (Not current.HasExpiry2) Then
                    ' we're covered
                    Return True
                End If
            End If
        End If
        Dim previousStatus = current.Status

        ' license is new/expired, go get a new license file.
        Me.ShowDialog()
        ' Success needs a result other than Cancel, a license that passes its own check and isn't
        ' unlocked, and, when expiry applies, an expiry date that hasn't passed.
        If Me.DialogResult <> Windows.Forms.DialogResult.Cancel _
        AndAlso Me.License.CheckLicense() AndAlso (Not Me.License.IsUnlocked()) _
        AndAlso (Not Me.IsExpiryEnabled OrElse Not Me.License.HasExpiry2 OrElse Not DateTime.Now > Me.License.Expires) Then

            ' if a different email or password combination was used, reset the old one to its original status.
            If Not String.Equals(current.LicensedTo, Me.License.LicensedTo) Then

                ' When validation swapped in a record for a different holder, its data is copied
                ' into the original object and saved, so code holding the original reference sees
                ' the new license.
                current.CopyFrom(Me.License)
                current.TrySave()
            End If
            Return True
        End If
        ' On failure the original record is refreshed unless it is unlocked.
        If Not current.IsUnlocked() Then
            current.Refresh()
        End If
        Return False
    End Function
End Class
End Namespace
