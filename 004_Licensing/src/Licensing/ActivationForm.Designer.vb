Namespace Licensing
Partial Friend NotInheritable Class ActivationForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Required designer variable.
	''' </summary>
    Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	#Region "Windows Form Designer generated code"

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	Private Sub InitializeComponent()
        pnlNotices = New System.Windows.Forms.Panel()
        btnEnterKey = New System.Windows.Forms.Button()
        btnBuy = New System.Windows.Forms.Button()
        OkButton = New System.Windows.Forms.Button()
        lblTitle = New System.Windows.Forms.Label()
        lblEnterKeyInfo = New System.Windows.Forms.Label()
        lblBuyInfo = New System.Windows.Forms.Label()
        lblStatus = New System.Windows.Forms.Label()
        pnlChoices = New System.Windows.Forms.Panel()
        lblExitInfo = New System.Windows.Forms.Label()
        btnExit = New System.Windows.Forms.Button()
        pnlEnterKey = New System.Windows.Forms.Panel()
        btnShowMachineId = New System.Windows.Forms.Button()
        lblKeyError = New System.Windows.Forms.Label()
        btnBack = New System.Windows.Forms.Button()
        btnActivate = New System.Windows.Forms.Button()
        btnPaste = New System.Windows.Forms.Button()
        btnLoadFile = New System.Windows.Forms.Button()
        txtKey = New System.Windows.Forms.TextBox()
        lblEnterKeyTitle = New System.Windows.Forms.Label()
        pnlSuccess = New System.Windows.Forms.Panel()
        CloseButton = New System.Windows.Forms.Button()
        lblSuccessInfo = New System.Windows.Forms.Label()
        lblSuccessTitle = New System.Windows.Forms.Label()
        pnlMachineId = New System.Windows.Forms.Panel()
        btnMachineIdBack = New System.Windows.Forms.Button()
        btnCopyMachineId = New System.Windows.Forms.Button()
        txtMachineId = New System.Windows.Forms.TextBox()
        lblMachineIdInfo = New System.Windows.Forms.Label()
        pnlChoices.SuspendLayout()
        pnlEnterKey.SuspendLayout()
        pnlSuccess.SuspendLayout()
        pnlMachineId.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlNotices
        ' 
        pnlNotices.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        pnlNotices.Dock = System.Windows.Forms.DockStyle.Left
        pnlNotices.Location = New System.Drawing.Point(0, 0)
        pnlNotices.Name = EmbeddedText.ReadString(14110)
        pnlNotices.Size = New System.Drawing.Size(196, 466)
        pnlNotices.TabIndex = 3
        ' 
        ' btnEnterKey
        ' 
        btnEnterKey.Location = New System.Drawing.Point(19, 178)
        btnEnterKey.Name = EmbeddedText.ReadString(14141)
        btnEnterKey.Size = New System.Drawing.Size(150, 29)
        btnEnterKey.TabIndex = 1
        btnEnterKey.Text = EmbeddedText.ReadString(14172)
        AddHandler btnEnterKey.Click, AddressOf btnEnterKey_Click
        ' 
        ' btnBuy
        ' 
        btnBuy.Location = New System.Drawing.Point(19, 265)
        btnBuy.Name = EmbeddedText.ReadString(14205)
        btnBuy.Size = New System.Drawing.Size(150, 29)
        btnBuy.TabIndex = 2
        btnBuy.Text = EmbeddedText.ReadString(14228)
        AddHandler btnBuy.Click, AddressOf btnBuy_Click
        ' 
        ' OkButton
        ' 
        OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        OkButton.Location = New System.Drawing.Point(19, 99)
        OkButton.Name = EmbeddedText.ReadString(14251)
        OkButton.Size = New System.Drawing.Size(150, 29)
        OkButton.TabIndex = 0
        OkButton.Text = EmbeddedText.ReadString(14282)
        ' 
        ' lblTitle
        ' 
        lblTitle.Font = New System.Drawing.Font(EmbeddedText.ReadString(83), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CByte(0))
        lblTitle.Location = New System.Drawing.Point(15, 10)
        lblTitle.Name = EmbeddedText.ReadString(14321)
        lblTitle.Size = New System.Drawing.Size(414, 36)
        lblTitle.TabIndex = 2
        lblTitle.Text = EmbeddedText.ReadString(14344)
        ' 
        ' lblEnterKeyInfo
        ' 
        lblEnterKeyInfo.Location = New System.Drawing.Point(15, 133)
        lblEnterKeyInfo.Name = EmbeddedText.ReadString(14363)
        lblEnterKeyInfo.Size = New System.Drawing.Size(411, 39)
        lblEnterKeyInfo.TabIndex = 4
        lblEnterKeyInfo.Text = EmbeddedText.ReadString(14394)
        lblEnterKeyInfo.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' lblBuyInfo
        ' 
        lblBuyInfo.Location = New System.Drawing.Point(15, 220)
        lblBuyInfo.Name = EmbeddedText.ReadString(14445)
        lblBuyInfo.Size = New System.Drawing.Size(411, 42)
        lblBuyInfo.TabIndex = 4
        lblBuyInfo.Text = EmbeddedText.ReadString(14394)
        lblBuyInfo.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' lblStatus
        ' 
        lblStatus.Location = New System.Drawing.Point(15, 55)
        lblStatus.Name = EmbeddedText.ReadString(14466)
        lblStatus.Size = New System.Drawing.Size(414, 41)
        lblStatus.TabIndex = 4
        lblStatus.Text = EmbeddedText.ReadString(14497)
        lblStatus.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' pnlChoices
        ' 
        pnlChoices.Controls.Add(lblTitle)
        pnlChoices.Controls.Add(lblStatus)
        pnlChoices.Controls.Add(btnEnterKey)
        pnlChoices.Controls.Add(lblExitInfo)
        pnlChoices.Controls.Add(lblBuyInfo)
        pnlChoices.Controls.Add(btnExit)
        pnlChoices.Controls.Add(btnBuy)
        pnlChoices.Controls.Add(lblEnterKeyInfo)
        pnlChoices.Controls.Add(OkButton)
        pnlChoices.Location = New System.Drawing.Point(230, 27)
        pnlChoices.Name = EmbeddedText.ReadString(14560)
        pnlChoices.Size = New System.Drawing.Size(446, 390)
        pnlChoices.TabIndex = 5
        ' 
        ' lblExitInfo
        ' 
        lblExitInfo.Location = New System.Drawing.Point(15, 299)
        lblExitInfo.Name = EmbeddedText.ReadString(14603)
        lblExitInfo.Size = New System.Drawing.Size(411, 42)
        lblExitInfo.TabIndex = 4
        lblExitInfo.Text = EmbeddedText.ReadString(14394)
        lblExitInfo.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' btnExit
        ' 
        btnExit.Location = New System.Drawing.Point(19, 344)
        btnExit.Name = EmbeddedText.ReadString(14618)
        btnExit.Size = New System.Drawing.Size(150, 29)
        btnExit.TabIndex = 3
        btnExit.Text = EmbeddedText.ReadString(14647)
        AddHandler btnExit.Click, AddressOf btnExit_Click
        ' 
        ' pnlEnterKey
        ' 
        pnlEnterKey.Controls.Add(btnShowMachineId)
        pnlEnterKey.Controls.Add(lblKeyError)
        pnlEnterKey.Controls.Add(btnBack)
        pnlEnterKey.Controls.Add(btnActivate)
        pnlEnterKey.Controls.Add(btnPaste)
        pnlEnterKey.Controls.Add(btnLoadFile)
        pnlEnterKey.Controls.Add(txtKey)
        pnlEnterKey.Controls.Add(lblEnterKeyTitle)
        pnlEnterKey.Location = New System.Drawing.Point(203, 157)
        pnlEnterKey.Name = EmbeddedText.ReadString(14672)
        pnlEnterKey.Size = New System.Drawing.Size(446, 389)
        pnlEnterKey.TabIndex = 7
        ' 
        ' btnShowMachineId
        ' 
        btnShowMachineId.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        btnShowMachineId.Location = New System.Drawing.Point(273, 196)
        btnShowMachineId.Name = EmbeddedText.ReadString(14703)
        btnShowMachineId.Size = New System.Drawing.Size(158, 30)
        btnShowMachineId.TabIndex = 13
        btnShowMachineId.Text = EmbeddedText.ReadString(14744)
        AddHandler btnShowMachineId.Click, AddressOf btnShowMachineId_Click
        ' 
        ' lblKeyError
        ' 
        lblKeyError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        lblKeyError.ForeColor = System.Drawing.Color.Red
        lblKeyError.Location = New System.Drawing.Point(12, 229)
        lblKeyError.Name = EmbeddedText.ReadString(14787)
        lblKeyError.Size = New System.Drawing.Size(423, 90)
        lblKeyError.TabIndex = 10
        lblKeyError.Text = EmbeddedText.ReadString(124)
        ' 
        ' btnBack
        ' 
        btnBack.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        btnBack.Location = New System.Drawing.Point(287, 350)
        btnBack.Name = EmbeddedText.ReadString(14836)
        btnBack.Size = New System.Drawing.Size(148, 27)
        btnBack.TabIndex = 5
        btnBack.Text = EmbeddedText.ReadString(14879)
        AddHandler btnBack.Click, AddressOf btnBack_Click
        ' 
        ' btnActivate
        ' 
        btnActivate.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        btnActivate.Location = New System.Drawing.Point(11, 197)
        btnActivate.Name = EmbeddedText.ReadString(14894)
        btnActivate.Size = New System.Drawing.Size(149, 29)
        btnActivate.TabIndex = 3
        btnActivate.Text = EmbeddedText.ReadString(14913)
        AddHandler btnActivate.Click, AddressOf btnActivate_Click
        ' 
        ' btnPaste
        ' 
        btnPaste.Location = New System.Drawing.Point(13, 40)
        btnPaste.Name = EmbeddedText.ReadString(14940)
        btnPaste.Size = New System.Drawing.Size(156, 33)
        btnPaste.TabIndex = 1
        btnPaste.Text = EmbeddedText.ReadString(14983)
        AddHandler btnPaste.Click, AddressOf btnPaste_Click
        ' 
        ' btnLoadFile
        ' 
        btnLoadFile.Location = New System.Drawing.Point(175, 40)
        btnLoadFile.Name = EmbeddedText.ReadString(15024)
        btnLoadFile.Size = New System.Drawing.Size(132, 33)
        btnLoadFile.TabIndex = 0
        btnLoadFile.Text = EmbeddedText.ReadString(15055)
        AddHandler btnLoadFile.Click, AddressOf btnLoadFile_Click
        ' 
        ' txtKey
        ' 
        txtKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        txtKey.Location = New System.Drawing.Point(10, 79)
        txtKey.Multiline = True
        txtKey.Name = EmbeddedText.ReadString(15090)
        txtKey.Size = New System.Drawing.Size(421, 112)
        txtKey.TabIndex = 2
        ' 
        ' lblEnterKeyTitle
        ' 
        lblEnterKeyTitle.Location = New System.Drawing.Point(12, 8)
        lblEnterKeyTitle.Name = EmbeddedText.ReadString(15119)
        lblEnterKeyTitle.Size = New System.Drawing.Size(429, 29)
        lblEnterKeyTitle.TabIndex = 4
        lblEnterKeyTitle.Text = EmbeddedText.ReadString(15138)
        ' 
        ' pnlSuccess
        ' 
        pnlSuccess.Controls.Add(CloseButton)
        pnlSuccess.Controls.Add(lblSuccessInfo)
        pnlSuccess.Controls.Add(lblSuccessTitle)
        pnlSuccess.Location = New System.Drawing.Point(214, 117)
        pnlSuccess.Name = EmbeddedText.ReadString(15165)
        pnlSuccess.Size = New System.Drawing.Size(464, 299)
        pnlSuccess.TabIndex = 8
        ' 
        ' CloseButton
        ' 
        CloseButton.DialogResult = System.Windows.Forms.DialogResult.OK
        CloseButton.Location = New System.Drawing.Point(22, 50)
        CloseButton.Name = EmbeddedText.ReadString(15194)
        CloseButton.Size = New System.Drawing.Size(150, 29)
        CloseButton.TabIndex = 5
        CloseButton.Text = EmbeddedText.ReadString(15225)
        AddHandler CloseButton.Click, AddressOf CloseButton_Click
        ' 
        ' lblSuccessInfo
        ' 
        lblSuccessInfo.Location = New System.Drawing.Point(19, 90)
        lblSuccessInfo.Name = EmbeddedText.ReadString(15252)
        lblSuccessInfo.Size = New System.Drawing.Size(409, 190)
        lblSuccessInfo.TabIndex = 4
        lblSuccessInfo.Text = EmbeddedText.ReadString(15279)
        ' 
        ' lblSuccessTitle
        ' 
        lblSuccessTitle.Font = New System.Drawing.Font(EmbeddedText.ReadString(83), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CByte(0))
        lblSuccessTitle.Location = New System.Drawing.Point(19, 11)
        lblSuccessTitle.Name = EmbeddedText.ReadString(15292)
        lblSuccessTitle.Size = New System.Drawing.Size(411, 36)
        lblSuccessTitle.TabIndex = 3
        lblSuccessTitle.Text = EmbeddedText.ReadString(14344)
        lblSuccessTitle.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' pnlMachineId
        ' 
        pnlMachineId.Controls.Add(btnMachineIdBack)
        pnlMachineId.Controls.Add(btnCopyMachineId)
        pnlMachineId.Controls.Add(txtMachineId)
        pnlMachineId.Controls.Add(lblMachineIdInfo)
        pnlMachineId.Location = New System.Drawing.Point(295, 10)
        pnlMachineId.Name = EmbeddedText.ReadString(15345)
        pnlMachineId.Size = New System.Drawing.Size(448, 379)
        pnlMachineId.TabIndex = 9
        ' 
        ' btnMachineIdBack
        ' 
        btnMachineIdBack.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        btnMachineIdBack.Location = New System.Drawing.Point(289, 341)
        btnMachineIdBack.Name = EmbeddedText.ReadString(15386)
        btnMachineIdBack.Size = New System.Drawing.Size(148, 27)
        btnMachineIdBack.TabIndex = 6
        btnMachineIdBack.Text = EmbeddedText.ReadString(14879)
        AddHandler btnMachineIdBack.Click, AddressOf btnMachineIdBack_Click
        ' 
        ' btnCopyMachineId
        ' 
        btnCopyMachineId.Location = New System.Drawing.Point(8, 97)
        btnCopyMachineId.Name = EmbeddedText.ReadString(15443)
        btnCopyMachineId.Size = New System.Drawing.Size(160, 28)
        btnCopyMachineId.TabIndex = 2
        btnCopyMachineId.Text = EmbeddedText.ReadString(15478)
        AddHandler btnCopyMachineId.Click, AddressOf btnCopyMachineId_Click
        ' 
        ' txtMachineId
        ' 
        txtMachineId.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        txtMachineId.Location = New System.Drawing.Point(7, 73)
        txtMachineId.Name = EmbeddedText.ReadString(15513)
        txtMachineId.ReadOnly = True
        txtMachineId.Size = New System.Drawing.Size(428, 21)
        txtMachineId.TabIndex = 1
        ' 
        ' lblMachineIdInfo
        ' 
        lblMachineIdInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        lblMachineIdInfo.Location = New System.Drawing.Point(6, 15)
        lblMachineIdInfo.Name = EmbeddedText.ReadString(15540)
        lblMachineIdInfo.Size = New System.Drawing.Size(431, 51)
        lblMachineIdInfo.TabIndex = 0
        lblMachineIdInfo.Text = EmbeddedText.ReadString(15581)
        ' 
        ' ActivationForm
        ' 
        AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        ClientSize = New System.Drawing.Size(834, 466)
        Controls.Add(pnlMachineId)
        Controls.Add(pnlChoices)
        Controls.Add(pnlEnterKey)
        Controls.Add(pnlSuccess)
        Controls.Add(pnlNotices)
        Font = New System.Drawing.Font(EmbeddedText.ReadString(15825), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        MaximizeBox = False
        MinimizeBox = False
        Name = EmbeddedText.ReadString(15840)
        SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = EmbeddedText.ReadString(6472)
        TopMost = True
        AddHandler Me.Load, AddressOf ActivationForm_Load
        AddHandler Me.Closing, AddressOf ActivationForm_Closing
        pnlChoices.ResumeLayout(False)
        pnlEnterKey.ResumeLayout(False)
        pnlEnterKey.PerformLayout()
        pnlSuccess.ResumeLayout(False)
        pnlMachineId.ResumeLayout(False)
        pnlMachineId.PerformLayout()
        ResumeLayout(False)
    End Sub

	#End Region

    Private pnlNotices As System.Windows.Forms.Panel
    Private btnEnterKey As System.Windows.Forms.Button
    Private btnBuy As System.Windows.Forms.Button
    Friend OkButton As System.Windows.Forms.Button
    Private lblTitle As System.Windows.Forms.Label
    Private lblEnterKeyInfo As System.Windows.Forms.Label
    Private lblBuyInfo As System.Windows.Forms.Label
    Private lblStatus As System.Windows.Forms.Label
    Private pnlChoices As System.Windows.Forms.Panel
    Private pnlEnterKey As System.Windows.Forms.Panel
    Private btnActivate As System.Windows.Forms.Button
    Private btnPaste As System.Windows.Forms.Button
    Private btnLoadFile As System.Windows.Forms.Button
    Private txtKey As System.Windows.Forms.TextBox
    Private lblEnterKeyTitle As System.Windows.Forms.Label
    Private btnBack As System.Windows.Forms.Button
    Private lblKeyError As System.Windows.Forms.Label
    Private pnlSuccess As System.Windows.Forms.Panel
    Private lblSuccessInfo As System.Windows.Forms.Label
    Private lblSuccessTitle As System.Windows.Forms.Label
    Friend CloseButton As System.Windows.Forms.Button
    Private lblExitInfo As System.Windows.Forms.Label
    Private btnExit As System.Windows.Forms.Button
    Private btnShowMachineId As System.Windows.Forms.Button
    Private pnlMachineId As System.Windows.Forms.Panel
    Private lblMachineIdInfo As System.Windows.Forms.Label
    Private btnMachineIdBack As System.Windows.Forms.Button
    Private btnCopyMachineId As System.Windows.Forms.Button
    Private txtMachineId As System.Windows.Forms.TextBox
End Class
End Namespace
