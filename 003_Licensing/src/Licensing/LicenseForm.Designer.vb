Namespace Licensing
Partial Friend Class LicenseForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private StatusPanel As Panel
    Private ChangePasswordButton As Button
    Private AccountInfoButton As Button
    Friend ContinueButton As Button
    Private LicenseHeadingLabel As Label
    Private PasswordInfoLabel As Label
    Private SettingsInfoLabel As Label
    Private LicenseStatusLabel As Label
    Private LicensePanel As Panel
    Private KeyEntryPanel As Panel
    Private ValidateButton As Button
    Private PasteButton As Button
    Private LoadFileButton As Button
    Private KeyTextBox As TextBox
    Private KeyPromptLabel As Label
    Private KeyEntryContinueButton As Button
    Private KeyMessageLabel As Label
    Private NotFoundPanel As Panel
    Private NotFoundMessageLabel As Label
    Private NotFoundHeadingLabel As Label
    Friend DetailsCloseButton As Button
    Private NewKeyInfoLabel As Label
    Private ViewLogButton As Button
    Private ShowMachineIdButton As Button
    Private MachineIdPanel As Panel
    Private MachineIdInfoLabel As Label
    Private MachineIdContinueButton As Button
    Private CopyButton As Button
    Private MachineIdTextBox As TextBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.StatusPanel = New Panel()
        Me.ChangePasswordButton = New Button()
        Me.AccountInfoButton = New Button()
        Me.ContinueButton = New Button()
        Me.LicenseHeadingLabel = New Label()
        Me.PasswordInfoLabel = New Label()
        Me.SettingsInfoLabel = New Label()
        Me.LicenseStatusLabel = New Label()
        Me.LicensePanel = New Panel()
        Me.NewKeyInfoLabel = New Label()
        Me.ViewLogButton = New Button()
        Me.KeyEntryPanel = New Panel()
        Me.ShowMachineIdButton = New Button()
        Me.KeyMessageLabel = New Label()
        Me.KeyEntryContinueButton = New Button()
        Me.ValidateButton = New Button()
        Me.PasteButton = New Button()
        Me.LoadFileButton = New Button()
        Me.KeyTextBox = New TextBox()
        Me.KeyPromptLabel = New Label()
        Me.NotFoundPanel = New Panel()
        Me.DetailsCloseButton = New Button()
        Me.NotFoundMessageLabel = New Label()
        Me.NotFoundHeadingLabel = New Label()
        Me.MachineIdPanel = New Panel()
        Me.MachineIdContinueButton = New Button()
        Me.CopyButton = New Button()
        Me.MachineIdTextBox = New TextBox()
        Me.MachineIdInfoLabel = New Label()
        Me.LicensePanel.SuspendLayout()
        Me.KeyEntryPanel.SuspendLayout()
        Me.NotFoundPanel.SuspendLayout()
        Me.MachineIdPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusPanel
        '
        Me.StatusPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.StatusPanel.Location = New System.Drawing.Point(0, 0)
        Me.StatusPanel.Name = "StatusPanel"
        Me.StatusPanel.Size = New System.Drawing.Size(196, 466)
        Me.StatusPanel.TabIndex = 3
        '
        'ChangePasswordButton
        '
        Me.ChangePasswordButton.Location = New System.Drawing.Point(19, 178)
        Me.ChangePasswordButton.Name = "ChangePasswordButton"
        Me.ChangePasswordButton.Size = New System.Drawing.Size(150, 29)
        Me.ChangePasswordButton.TabIndex = 1
        Me.ChangePasswordButton.Text = "Change Password..."
        AddHandler Me.ChangePasswordButton.Click, New System.EventHandler(AddressOf Me.ChangePasswordButton_Click)
        '
        'AccountInfoButton
        '
        Me.AccountInfoButton.Location = New System.Drawing.Point(19, 265)
        Me.AccountInfoButton.Name = "AccountInfoButton"
        Me.AccountInfoButton.Size = New System.Drawing.Size(150, 29)
        Me.AccountInfoButton.TabIndex = 2
        Me.AccountInfoButton.Text = "Account Info..."
        AddHandler Me.AccountInfoButton.Click, New System.EventHandler(AddressOf Me.AccountInfoButton_Click)
        '
        'ContinueButton
        '
        Me.ContinueButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ContinueButton.Location = New System.Drawing.Point(19, 99)
        Me.ContinueButton.Name = "ContinueButton"
        Me.ContinueButton.Size = New System.Drawing.Size(150, 29)
        Me.ContinueButton.TabIndex = 0
        Me.ContinueButton.Text = "Continue Running"
        '
        'LicenseHeadingLabel
        '
        Me.LicenseHeadingLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseHeadingLabel.Location = New System.Drawing.Point(15, 10)
        Me.LicenseHeadingLabel.Name = "LicenseHeadingLabel"
        Me.LicenseHeadingLabel.Size = New System.Drawing.Size(414, 36)
        Me.LicenseHeadingLabel.TabIndex = 2
        Me.LicenseHeadingLabel.Text = "Heading"
        '
        'PasswordInfoLabel
        '
        Me.PasswordInfoLabel.Location = New System.Drawing.Point(15, 133)
        Me.PasswordInfoLabel.Name = "PasswordInfoLabel"
        Me.PasswordInfoLabel.Size = New System.Drawing.Size(411, 39)
        Me.PasswordInfoLabel.TabIndex = 4
        Me.PasswordInfoLabel.Text = "details..."
        Me.PasswordInfoLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'SettingsInfoLabel
        '
        Me.SettingsInfoLabel.Location = New System.Drawing.Point(15, 220)
        Me.SettingsInfoLabel.Name = "SettingsInfoLabel"
        Me.SettingsInfoLabel.Size = New System.Drawing.Size(411, 42)
        Me.SettingsInfoLabel.TabIndex = 4
        Me.SettingsInfoLabel.Text = "details..."
        Me.SettingsInfoLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'LicenseStatusLabel
        '
        Me.LicenseStatusLabel.Location = New System.Drawing.Point(15, 55)
        Me.LicenseStatusLabel.Name = "LicenseStatusLabel"
        Me.LicenseStatusLabel.Size = New System.Drawing.Size(414, 41)
        Me.LicenseStatusLabel.TabIndex = 4
        Me.LicenseStatusLabel.Text = "details..."
        Me.LicenseStatusLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'LicensePanel
        '
        Me.LicensePanel.Controls.Add(Me.LicenseHeadingLabel)
        Me.LicensePanel.Controls.Add(Me.LicenseStatusLabel)
        Me.LicensePanel.Controls.Add(Me.ChangePasswordButton)
        Me.LicensePanel.Controls.Add(Me.NewKeyInfoLabel)
        Me.LicensePanel.Controls.Add(Me.SettingsInfoLabel)
        Me.LicensePanel.Controls.Add(Me.ViewLogButton)
        Me.LicensePanel.Controls.Add(Me.AccountInfoButton)
        Me.LicensePanel.Controls.Add(Me.PasswordInfoLabel)
        Me.LicensePanel.Controls.Add(Me.ContinueButton)
        Me.LicensePanel.Location = New System.Drawing.Point(230, 27)
        Me.LicensePanel.Name = "LicensePanel"
        Me.LicensePanel.Size = New System.Drawing.Size(446, 390)
        Me.LicensePanel.TabIndex = 5
        '
        'NewKeyInfoLabel
        '
        Me.NewKeyInfoLabel.Location = New System.Drawing.Point(15, 299)
        Me.NewKeyInfoLabel.Name = "NewKeyInfoLabel"
        Me.NewKeyInfoLabel.Size = New System.Drawing.Size(411, 42)
        Me.NewKeyInfoLabel.TabIndex = 4
        Me.NewKeyInfoLabel.Text = "details..."
        Me.NewKeyInfoLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ViewLogButton
        '
        Me.ViewLogButton.Location = New System.Drawing.Point(19, 344)
        Me.ViewLogButton.Name = "ViewLogButton"
        Me.ViewLogButton.Size = New System.Drawing.Size(150, 29)
        Me.ViewLogButton.TabIndex = 3
        Me.ViewLogButton.Text = "View Log File"
        AddHandler Me.ViewLogButton.Click, New System.EventHandler(AddressOf Me.ViewLogButton_Click)
        '
        'KeyEntryPanel
        '
        Me.KeyEntryPanel.Controls.Add(Me.ShowMachineIdButton)
        Me.KeyEntryPanel.Controls.Add(Me.KeyMessageLabel)
        Me.KeyEntryPanel.Controls.Add(Me.KeyEntryContinueButton)
        Me.KeyEntryPanel.Controls.Add(Me.ValidateButton)
        Me.KeyEntryPanel.Controls.Add(Me.PasteButton)
        Me.KeyEntryPanel.Controls.Add(Me.LoadFileButton)
        Me.KeyEntryPanel.Controls.Add(Me.KeyTextBox)
        Me.KeyEntryPanel.Controls.Add(Me.KeyPromptLabel)
        Me.KeyEntryPanel.Location = New System.Drawing.Point(203, 157)
        Me.KeyEntryPanel.Name = "KeyEntryPanel"
        Me.KeyEntryPanel.Size = New System.Drawing.Size(446, 389)
        Me.KeyEntryPanel.TabIndex = 7
        '
        'ShowMachineIdButton
        '
        Me.ShowMachineIdButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowMachineIdButton.Location = New System.Drawing.Point(273, 196)
        Me.ShowMachineIdButton.Name = "ShowMachineIdButton"
        Me.ShowMachineIdButton.Size = New System.Drawing.Size(158, 30)
        Me.ShowMachineIdButton.TabIndex = 13
        Me.ShowMachineIdButton.Text = "Paste from clipboard"
        AddHandler Me.ShowMachineIdButton.Click, New System.EventHandler(AddressOf Me.ShowMachineIdButton_Click)
        '
        'KeyMessageLabel
        '
        Me.KeyMessageLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyMessageLabel.ForeColor = System.Drawing.Color.Red
        Me.KeyMessageLabel.Location = New System.Drawing.Point(12, 229)
        Me.KeyMessageLabel.Name = "KeyMessageLabel"
        Me.KeyMessageLabel.Size = New System.Drawing.Size(423, 90)
        Me.KeyMessageLabel.TabIndex = 10
        Me.KeyMessageLabel.Text = "msg..."
        '
        'KeyEntryContinueButton
        '
        Me.KeyEntryContinueButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyEntryContinueButton.Location = New System.Drawing.Point(287, 350)
        Me.KeyEntryContinueButton.Name = "KeyEntryContinueButton"
        Me.KeyEntryContinueButton.Size = New System.Drawing.Size(148, 27)
        Me.KeyEntryContinueButton.TabIndex = 5
        Me.KeyEntryContinueButton.Text = "Continue"
        AddHandler Me.KeyEntryContinueButton.Click, New System.EventHandler(AddressOf Me.KeyEntryContinueButton_Click)
        '
        'ValidateButton
        '
        Me.ValidateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ValidateButton.Location = New System.Drawing.Point(11, 197)
        Me.ValidateButton.Name = "ValidateButton"
        Me.ValidateButton.Size = New System.Drawing.Size(149, 29)
        Me.ValidateButton.TabIndex = 3
        Me.ValidateButton.Text = "Validate"
        AddHandler Me.ValidateButton.Click, New System.EventHandler(AddressOf Me.ValidateButton_Click)
        '
        'PasteButton
        '
        Me.PasteButton.Location = New System.Drawing.Point(13, 40)
        Me.PasteButton.Name = "PasteButton"
        Me.PasteButton.Size = New System.Drawing.Size(156, 33)
        Me.PasteButton.TabIndex = 1
        Me.PasteButton.Text = "Paste from clip board"
        AddHandler Me.PasteButton.Click, New System.EventHandler(AddressOf Me.PasteButton_Click)
        '
        'LoadFileButton
        '
        Me.LoadFileButton.Location = New System.Drawing.Point(175, 40)
        Me.LoadFileButton.Name = "LoadFileButton"
        Me.LoadFileButton.Size = New System.Drawing.Size(132, 33)
        Me.LoadFileButton.TabIndex = 0
        Me.LoadFileButton.Text = "Load from file"
        AddHandler Me.LoadFileButton.Click, New System.EventHandler(AddressOf Me.LoadFileButton_Click)
        '
        'KeyTextBox
        '
        Me.KeyTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyTextBox.Location = New System.Drawing.Point(10, 79)
        Me.KeyTextBox.Multiline = True
        Me.KeyTextBox.Name = "KeyTextBox"
        Me.KeyTextBox.Size = New System.Drawing.Size(421, 112)
        Me.KeyTextBox.TabIndex = 2
        '
        'KeyPromptLabel
        '
        Me.KeyPromptLabel.Location = New System.Drawing.Point(12, 8)
        Me.KeyPromptLabel.Name = "KeyPromptLabel"
        Me.KeyPromptLabel.Size = New System.Drawing.Size(429, 29)
        Me.KeyPromptLabel.TabIndex = 4
        Me.KeyPromptLabel.Text = "Paste license key from Sample Org:"
        '
        'NotFoundPanel
        '
        Me.NotFoundPanel.Controls.Add(Me.DetailsCloseButton)
        Me.NotFoundPanel.Controls.Add(Me.NotFoundMessageLabel)
        Me.NotFoundPanel.Controls.Add(Me.NotFoundHeadingLabel)
        Me.NotFoundPanel.Location = New System.Drawing.Point(214, 117)
        Me.NotFoundPanel.Name = "NotFoundPanel"
        Me.NotFoundPanel.Size = New System.Drawing.Size(464, 299)
        Me.NotFoundPanel.TabIndex = 8
        '
        'DetailsCloseButton
        '
        Me.DetailsCloseButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.DetailsCloseButton.Location = New System.Drawing.Point(22, 50)
        Me.DetailsCloseButton.Name = "DetailsCloseButton"
        Me.DetailsCloseButton.Size = New System.Drawing.Size(150, 29)
        Me.DetailsCloseButton.TabIndex = 5
        Me.DetailsCloseButton.Text = "Continue"
        AddHandler Me.DetailsCloseButton.Click, New System.EventHandler(AddressOf Me.DetailsCloseButton_Click)
        '
        'NotFoundMessageLabel
        '
        Me.NotFoundMessageLabel.Location = New System.Drawing.Point(19, 90)
        Me.NotFoundMessageLabel.Name = "NotFoundMessageLabel"
        Me.NotFoundMessageLabel.Size = New System.Drawing.Size(409, 190)
        Me.NotFoundMessageLabel.TabIndex = 4
        Me.NotFoundMessageLabel.Text = "msg..."
        '
        'NotFoundHeadingLabel
        '
        Me.NotFoundHeadingLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NotFoundHeadingLabel.Location = New System.Drawing.Point(19, 11)
        Me.NotFoundHeadingLabel.Name = "NotFoundHeadingLabel"
        Me.NotFoundHeadingLabel.Size = New System.Drawing.Size(411, 36)
        Me.NotFoundHeadingLabel.TabIndex = 3
        Me.NotFoundHeadingLabel.Text = "Heading"
        Me.NotFoundHeadingLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'MachineIdPanel
        '
        Me.MachineIdPanel.Controls.Add(Me.MachineIdContinueButton)
        Me.MachineIdPanel.Controls.Add(Me.CopyButton)
        Me.MachineIdPanel.Controls.Add(Me.MachineIdTextBox)
        Me.MachineIdPanel.Controls.Add(Me.MachineIdInfoLabel)
        Me.MachineIdPanel.Location = New System.Drawing.Point(295, 10)
        Me.MachineIdPanel.Name = "MachineIdPanel"
        Me.MachineIdPanel.Size = New System.Drawing.Size(448, 379)
        Me.MachineIdPanel.TabIndex = 9
        '
        'MachineIdContinueButton
        '
        Me.MachineIdContinueButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MachineIdContinueButton.Location = New System.Drawing.Point(289, 341)
        Me.MachineIdContinueButton.Name = "MachineIdContinueButton"
        Me.MachineIdContinueButton.Size = New System.Drawing.Size(148, 27)
        Me.MachineIdContinueButton.TabIndex = 6
        Me.MachineIdContinueButton.Text = "Continue"
        AddHandler Me.MachineIdContinueButton.Click, New System.EventHandler(AddressOf Me.MachineIdContinueButton_Click)
        '
        'CopyButton
        '
        Me.CopyButton.Location = New System.Drawing.Point(8, 97)
        Me.CopyButton.Name = "CopyButton"
        Me.CopyButton.Size = New System.Drawing.Size(160, 28)
        Me.CopyButton.TabIndex = 2
        Me.CopyButton.Text = "copy to clipboard"
        AddHandler Me.CopyButton.Click, New System.EventHandler(AddressOf Me.CopyButton_Click)
        '
        'MachineIdTextBox
        '
        Me.MachineIdTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MachineIdTextBox.Location = New System.Drawing.Point(7, 73)
        Me.MachineIdTextBox.Name = "MachineIdTextBox"
        Me.MachineIdTextBox.ReadOnly = True
        Me.MachineIdTextBox.Size = New System.Drawing.Size(428, 21)
        Me.MachineIdTextBox.TabIndex = 1
        '
        'MachineIdInfoLabel
        '
        Me.MachineIdInfoLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MachineIdInfoLabel.Location = New System.Drawing.Point(6, 15)
        Me.MachineIdInfoLabel.Name = "MachineIdInfoLabel"
        Me.MachineIdInfoLabel.Size = New System.Drawing.Size(431, 51)
        Me.MachineIdInfoLabel.TabIndex = 0
        Me.MachineIdInfoLabel.Text = "This key was sent by the IRB to the following person:"
        '
        'LicenseForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(834, 466)
        Me.Controls.Add(Me.MachineIdPanel)
        Me.Controls.Add(Me.LicensePanel)
        Me.Controls.Add(Me.KeyEntryPanel)
        Me.Controls.Add(Me.NotFoundPanel)
        Me.Controls.Add(Me.StatusPanel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Properties"
        Me.TopMost = True
        AddHandler Me.Load, New EventHandler(AddressOf Me.LicenseForm_Load)
        AddHandler Me.Closing, New System.ComponentModel.CancelEventHandler(AddressOf Me.LicenseForm_Closing)

        Me.LicensePanel.ResumeLayout(False)
        Me.KeyEntryPanel.ResumeLayout(False)
        Me.KeyEntryPanel.PerformLayout()
        Me.NotFoundPanel.ResumeLayout(False)
        Me.MachineIdPanel.ResumeLayout(False)
        Me.MachineIdPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
