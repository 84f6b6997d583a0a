Namespace Licensing
''' <summary>
''' Shows the current license state of the product and lets the user enter an activation key,
''' buy a license or exit.
''' </summary>
Partial Friend NotInheritable Class ActivationForm

#Region "Constructor"
    Friend Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal license As LicenseClient)
        ' Chains to the parameterless constructor so InitializeComponent runs before License is
        ' set.
        MyClass.New()
        ' Keep a reference to the license we are looking at
        Me.License = license
    End Sub
#End Region

#Region "States"

    Private mProductName As String
    Private mOptions As ValidationOptions
    Private mShowMachineId As Boolean
    Friend TrialActive As Boolean
    Friend License As LicenseClient
    Private mPanels() As Panel
    Private mExitRequested As Boolean
    Private mPurchaseUrl As String = EmbeddedText.ReadString(18249)

    ''' <summary>
    ''' Name of the product shown in the dialog.
    ''' </summary>
    Public Property ProductTitle() As String
        Get
            Return mProductName
        End Get
        Set(ByVal value As String)
            mProductName = value
        End Set
    End Property

    Public Property Options() As ValidationOptions
        Get
            Return mOptions
        End Get
        Set(ByVal value As ValidationOptions)
            mOptions = value
        End Set
    End Property

    Public Property ShowMachineIdButton() As Boolean
        Get
            Return mShowMachineId
        End Get
        Set(ByVal value As Boolean)
            mShowMachineId = value
        End Set
    End Property

    Public Property PurchaseUrl() As String
        Get
            Return mPurchaseUrl
        End Get
        Set(ByVal value As String)
            mPurchaseUrl = value
        End Set
    End Property

    Public Property IsTrialActive() As Boolean
        Get
            Return TrialActive
        End Get
        Set(ByVal value As Boolean)
            TrialActive = value
        End Set
    End Property

#End Region

#Region "Event handlers"

    Private Sub btnEnterKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowOnlyPanel(pnlEnterKey)
    End Sub

    ''' <summary>
    ''' mPanels is filled in Load, so this must not run before Load. pnlNotices is not in mPanels,
    ''' so it stays docked left. Each panel's Show method fills its text before the panel becomes
    ''' visible and fills the form.
    ''' </summary>
    Private Sub ShowOnlyPanel(ByVal pnlToShow As Panel)
        ' Notices are rebuilt on every panel switch, so the limits reflect the current License,
        ' including one replaced after activation.
        UpdateNotices()
        For Each p As Panel In mPanels
            p.Visible = False
            p.Dock = DockStyle.None
        Next
        If pnlToShow Is pnlChoices Then
            ShowChoices()
        ElseIf pnlToShow Is pnlEnterKey Then
            ShowEnterKey()
        ElseIf pnlToShow Is pnlSuccess Then
            ShowSuccess()
        ElseIf pnlToShow Is pnlMachineId Then
            ShowMachineId()
        End If

        pnlToShow.Visible = True
        pnlToShow.Dock = DockStyle.Fill
        PerformLayout()
    End Sub

#Region "Panel 1: Machine Id"

    Private Sub ShowMachineId()
        txtMachineId.Text = License.GetMachineId()
    End Sub

#End Region

#Region "Panel 2: Choices"

    Private Sub ShowChoices()
        lblTitle.Text = EmbeddedText.ReadString(15881) & mProductName & EmbeddedText.ReadString(4241)
        lblEnterKeyInfo.Text = EmbeddedText.ReadString(15932) & mProductName & EmbeddedText.ReadString(15985)
        lblBuyInfo.Text = EmbeddedText.ReadString(16147) & mProductName & EmbeddedText.ReadString(16172)
        lblExitInfo.Text = EmbeddedText.ReadString(16249) & mProductName & EmbeddedText.ReadString(16266)

        ' The status is an error when validation fails, a persistent flag is set, or the expiry
        ' date has passed. This also disables OK, so the user must enter a key, buy or exit.
        If Not License.Validate() OrElse (License.HasPersistentFlag() OrElse DateTime.Now > License.ExpiryDate) Then
            Dim knownFlags As LicenseStatus = LicenseStatus.NotActivated Or LicenseStatus.KeyInvalid Or LicenseStatus.Expired
            If TrialActive Then
                knownFlags = knownFlags Or LicenseStatus.TrialExpired
            End If
            ' If Status has any bit outside knownFlags, the formatted text shows the raw status.
            ' Otherwise a generic message is shown. Example: NotActivated Or Expired gives the
            ' generic text; Expired plus any unknown bit gives the detailed text. TrialExpired
            ' counts as known only while a trial is active.
            If (CInt(License.Status) And Not CInt(knownFlags)) <> 0 Then
                lblStatus.Text = String.Format(EmbeddedText.ReadString(16347), License.Status)
            Else
                lblStatus.Text = EmbeddedText.ReadString(16721)
            End If
            lblStatus.ForeColor = Color.Red
            OkButton.Enabled = False
        Else
            lblStatus.Text = EmbeddedText.ReadString(17075) & mProductName & EmbeddedText.ReadString(17138)
        End If
    End Sub

#End Region

#Region "Panel 3: Enter Key"

    Private Sub ShowEnterKey()
        lblEnterKeyTitle.Text = EmbeddedText.ReadString(17239) & mProductName & EmbeddedText.ReadString(17286)
        lblKeyError.Visible = False
        btnShowMachineId.Visible = mShowMachineId
    End Sub

#End Region

#Region "Panel 4: Success"

    Private Sub ShowSuccess()
        lblSuccessTitle.Text = EmbeddedText.ReadString(17301) & mProductName & EmbeddedText.ReadString(4241)
        If Not IsNullOrEmpty(License.ActivationMessage) Then
            lblSuccessInfo.Text = EmbeddedText.ReadString(17352) & License.ActivationMessage
            lblSuccessInfo.Visible = True
        Else
            lblSuccessInfo.Visible = False
        End If
    End Sub

#End Region

#Region "Notices"

    Private Sub UpdateNotices()
        ' AndAlso binds tighter than OrElse. Notices are hidden when the key is null or empty, or
        ' when the activation check fails and there is no active time-limited trial.
        If License.LicenseKey Is Nothing OrElse (License.LicenseKey = String.Empty OrElse Not License.CheckActivationState2() AndAlso (Not TrialActive OrElse Not License.TimeLimited)) Then
            pnlNotices.Visible = False
            Return
        End If
        pnlNotices.Visible = True
        pnlNotices.Controls.Clear()
        Dim daysSpan As TimeSpan
        Dim daysLeft As Integer
        Dim daysText As String
        Dim totalDays As Integer
        Dim daysNotice As ExpiryNotice
        Dim usesLeft As Integer
        Dim usesText As String
        Dim usesNotice As ExpiryNotice
        Dim launchesLeft As Integer
        Dim launchesText As String
        Dim launchesNotice As ExpiryNotice
        Dim sessionsLeft As Integer
        Dim sessionsText As String
        Dim sessionsNotice As ExpiryNotice
        If TrialActive Then
            If License.TimeLimited Then
                ' Only dates are subtracted, so the time of day is ignored. Example: expiry on the
                ' 10th, today the 7th, gives 3 days at any hour. A past expiry is clamped to 0.
                daysSpan = License.ExpiryDate.Date - DateTime.Now.Date
                daysLeft = daysSpan.Days
                If daysLeft < 0 Then daysLeft = 0
                Dim daysFormat As String = EmbeddedText.ReadString(17421)
                Dim expiry As DateTime = License.ExpiryDate
                daysText = String.Format(daysFormat, expiry.ToString(EmbeddedText.ReadString(17508)), daysLeft)
                ' If StartDate is after ExpiryDate, the total is clamped to 0 rather than going
                ' negative.
                totalDays = (License.ExpiryDate.Date - License.StartDate.Date).Days
                If totalDays < 0 Then totalDays = 0
                daysNotice = New ExpiryNotice(daysText, daysLeft, totalDays)
                pnlNotices.Controls.Add(daysNotice)
                daysNotice.Dock = DockStyle.Top
            End If
        End If
        If License.HasUseLimit Then
            ' Uses left are clamped at 0 when overspent; otherwise one is added. Example: 10
            ' allowed, 7 done shows 4.
            usesLeft = License.UsesAllowed - License.UsesDone
            If usesLeft < 0 Then
                usesLeft = 0
            Else
                usesLeft += 1
            End If
            usesText = String.Format(EmbeddedText.ReadString(17531), usesLeft, License.UsesAllowed)
            usesNotice = New ExpiryNotice(usesText, usesLeft, License.UsesAllowed)
            pnlNotices.Controls.Add(usesNotice)
            usesNotice.Dock = DockStyle.Top
        End If
        If License.HasLaunchLimit Then
            ' One is added only while below the allowance, so the shown value never exceeds
            ' LaunchesAllowed. Example: 5 allowed, 0 done shows 5; 5 allowed, 3 done shows 3.
            launchesLeft = License.LaunchesAllowed - License.LaunchesDone
            If launchesLeft < 0 Then
                launchesLeft = 0
            ElseIf launchesLeft < License.LaunchesAllowed Then
                launchesLeft += 1
            End If
            launchesText = String.Format(EmbeddedText.ReadString(17584), launchesLeft, License.LaunchesAllowed)
            launchesNotice = New ExpiryNotice(launchesText, launchesLeft, License.LaunchesAllowed)
            pnlNotices.Controls.Add(launchesNotice)
            launchesNotice.Dock = DockStyle.Top
        End If
        If License.HasSessionLimit Then
            ' Follows the same rule as launches: clamped at 0 and capped at SessionsAllowed.
            sessionsLeft = License.SessionsAllowed - License.SessionsDone
            If sessionsLeft < 0 Then
                sessionsLeft = 0
            ElseIf sessionsLeft < License.SessionsAllowed Then
                sessionsLeft += 1
            End If
            sessionsText = String.Format(EmbeddedText.ReadString(17663), sessionsLeft, License.SessionsAllowed)
            sessionsNotice = New ExpiryNotice(sessionsText, sessionsLeft, License.SessionsAllowed)
            pnlNotices.Controls.Add(sessionsNotice)
            sessionsNotice.Dock = DockStyle.Top
        End If
    End Sub

#End Region

    Private Sub ActivationForm_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' The client area fits the notices column beside the choices panel. MinimumSize is taken
        ' from the resulting window size, so the form cannot shrink below it.
        ClientSize = New Size(pnlNotices.Width + pnlChoices.Width, pnlChoices.Height)
        MinimumSize = Size

        mPanels = New Panel() {pnlEnterKey, pnlChoices, pnlSuccess, pnlMachineId}
        Text = mProductName

        ' With no options set, the dialog opens on the choices; any option opens it straight on
        ' key entry.
        If CInt(mOptions) = 0 Then
            ShowOnlyPanel(pnlChoices)
        Else
            ShowOnlyPanel(pnlEnterKey)
        End If
    End Sub

#Region "Key Entry"

    Private Sub btnLoadFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fileDialog As New OpenFileDialog
        fileDialog.Filter = EmbeddedText.ReadString(17716)
        If fileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Using reader As IO.StreamReader = IO.File.OpenText(fileDialog.FileName)
                txtKey.Text = reader.ReadToEnd()
            End Using
        End If
    End Sub

    Private Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim theObj As IDataObject = Clipboard.GetDataObject()
        ' TryCast yields Nothing when the clipboard holds no text, which clears the box.
        txtKey.Text = TryCast(theObj.GetData(DataFormats.Text, True), String)
    End Sub

    Private Sub btnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If IsNullOrEmpty(txtKey.Text) Then
                lblKeyError.Text = EmbeddedText.ReadString(17755)
                lblKeyError.Visible = True
                Return
            End If
            If Not IsNullOrEmpty(txtKey.Text) Then
                lblKeyError.Text = EmbeddedText.ReadString(17907)
                ' Pending window messages are processed before activation runs on the UI thread.
                Application.DoEvents()
                ' Activation runs on a fresh instance of the same runtime type with the same
                ' settings, so a failed attempt leaves the current License untouched.
                Dim newLicense As LicenseClient = TryCast(Activator.CreateInstance(License.GetType()), LicenseClient)
                newLicense.ProductId = License.ProductId
                newLicense.ProductVersion = License.ProductVersion
                newLicense.ServerAddress = License.ServerAddress
                newLicense.StoragePath = License.StoragePath
                newLicense.ApplicationName = License.ApplicationName
                newLicense.PublicKey = License.PublicKey
                newLicense.TrialSettings = License.TrialSettings

                ' An empty string is passed as the second argument.
                Dim result As ActivationResult = newLicense.Activate2(txtKey.Text, String.Empty)
                If result = ActivationResult.InvalidFormat Then
                    Dim message As String = EmbeddedText.ReadString(17956)
                    Dim lastError As Exception = newLicense.GetErrorFor(LicenseStatus.KeyFormatError)
                    If lastError IsNot Nothing AndAlso Not IsNullOrEmpty(lastError.Message) Then
                        message += lastError.Message
                    Else
                        message += EmbeddedText.ReadString(13651)
                    End If
                    lblKeyError.Text = message
                    lblKeyError.Visible = True
                    Return
                End If
                ' The key is stored on the new instance only on Success.
                If result = ActivationResult.Success Then
                    newLicense.LicenseKey = txtKey.Text
                End If

                ' The current license is swapped only when Status is exactly 0. The old one is
                ' released before the reference is replaced.
                If CInt(newLicense.Status) = 0 Then
                    License.Release()
                    License = newLicense
                End If

                If CInt(newLicense.Status) <> 0 Then
                    Dim detail As String = EmbeddedText.ReadString(18009) & newLicense.Status.ToString()
                    Dim statusError As Exception = newLicense.GetErrorFor(newLicense.Status)
                    If statusError IsNot Nothing Then
                        detail = detail & EmbeddedText.ReadString(18034) & statusError.Message
                    End If
                    lblKeyError.Text = EmbeddedText.ReadString(18069) & detail
                    lblKeyError.Visible = True
                Else
                    ShowOnlyPanel(pnlSuccess)
                End If
            End If
        Catch ex As Exception
            ' Any failure is shown in the error label with its type name, and the dialog stays on
            ' key entry.
            lblKeyError.Text = ex.GetType().ToString() & EmbeddedText.ReadString(18233) & ex.Message
            lblKeyError.Visible = True
        End Try
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowOnlyPanel(pnlChoices)
    End Sub

#End Region

#Region "Other Buttons"

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mExitRequested = True
        Close()
    End Sub

    Private Sub btnBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            OpenUrl(mPurchaseUrl)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every close except Exit, including the title bar close box, counts as accepted.
    ''' </summary>
    Private Sub ActivationForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Unless the user asked to exit, the dialog counts as accepted
        If Not mExitRequested Then
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub btnShowMachineId_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowOnlyPanel(pnlMachineId)
    End Sub

    Private Sub btnCopyMachineId_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim c As New DataObject(DataFormats.Text, txtMachineId.Text)
        Clipboard.SetDataObject(c)
    End Sub

    Private Sub btnMachineIdBack_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowOnlyPanel(pnlEnterKey)
    End Sub

#End Region

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Nothing counts as empty.
    ''' </summary>
    Friend Shared Function IsNullOrEmpty(ByVal value As Array) As Boolean
        If value IsNot Nothing Then
            Return value.Length = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' Nothing counts as empty, the same as String.IsNullOrEmpty.
    ''' </summary>
    Friend Shared Function IsNullOrEmpty(ByVal value As String) As Boolean
        If value IsNot Nothing Then
            Return value.Length = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shell execute lets the URL open in its registered handler. Callers handle failures;
    ''' btnBuy_Click ignores them.
    ''' </summary>
    Friend Shared Sub OpenUrl(ByVal url As String)
        Dim info As New ProcessStartInfo(url, String.Empty)
        info.UseShellExecute = True
        info.Verb = EmbeddedText.ReadString(18240)
        info.WindowStyle = ProcessWindowStyle.Maximized
        Dim proc As Process = Process.Start(info)
    End Sub

    ''' <summary>
    ''' Returns True when the dialog closes with a license that validates, has no persistent flag
    ''' and is not an expired time-limited trial. In every other case it returns False.
    ''' </summary>
    Friend Function ShowActivationDialog() As Boolean
        Dim original As LicenseClient = License
        ' With no options, when activation fails and there is no active time-limited trial, it
        ' returns True without showing the dialog.
        If CInt(Options) = 0 Then
            If Not original.CheckActivationState2() Then
                If Not TrialActive OrElse Not original.TimeLimited Then
                    Return True
                End If
            End If
        End If
        Dim status As LicenseStatus = original.Status
        Dim dialogAnswer As System.Windows.Forms.DialogResult = ShowDialog()
        If DialogResult <> System.Windows.Forms.DialogResult.Cancel Then
            If License.Validate() Then
                If Not License.HasPersistentFlag() Then
                    If Not TrialActive OrElse (Not License.TimeLimited OrElse Not (DateTime.Now > License.ExpiryDate)) Then
                        ' The accepted license is copied into the caller's instance and saved only
                        ' when its key differs. The caller's reference never changes.
                        If Not String.Equals(original.LicenseKey, License.LicenseKey) Then
                            original.CopyFrom(License)
                            Dim saved As Boolean = original.TrySave()
                        End If
                        Return True
                    End If
                End If
            End If
        End If
        ' On refusal the original is reset unless it carries the persistent flag.
        If Not original.HasPersistentFlag() Then
            original.Reset2()
        End If
        Return False
    End Function

#End Region

End Class
End Namespace
