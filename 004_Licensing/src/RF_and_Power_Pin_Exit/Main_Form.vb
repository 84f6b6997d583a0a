' Runs a small form whose load handler sets up a session through PcbHelpers and then closes, and
' offers get_license to check a license file against this application. Layout values, messages and
' flags are read from EmbeddedValues and EmbeddedText at fixed offsets. On load, LoadConfiguration
' runs before OpenDocument, and PcbHelpers.UserConfirmed is checked after each call, so the form
' shows a message and closes when either step leaves it at the rejecting value. get_license finds
' the license text, compares the license's machine hash with a SHA-512 hash of the product name,
' then checks status and a feature.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Licensing

Namespace RF_and_Power_Pin_Exit
    Partial Public Class Main_Form
        Inherits System.Windows.Forms.Form

        Private _components As System.ComponentModel.IContainer
        ''' <summary>
        ''' The only control added to the form. Its font, position, size, tab index and text all
        ''' come from embedded reads.
        ''' </summary>
        Private _infoLabel As Label
        ''' <summary>
        ''' All three dialogs are created in InitializeComponent, but only dlg_open receives a
        ''' setting there.
        ''' </summary>
        Public dlg_folder As FolderBrowserDialog
        Public dlg_open As OpenFileDialog
        Public dlg_save As SaveFileDialog

        ''' <summary>
        ''' InitializeComponent must run first, because Main_FormLoad appends to the title it sets.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main_Form))
            Me.dlg_save = New SaveFileDialog()
            Me.dlg_open = New OpenFileDialog()
            Me.dlg_folder = New FolderBrowserDialog()
            Me._infoLabel = New Label()
            Me.SuspendLayout()
            '
            'dlg_open
            '
            Me.dlg_open.CheckPathExists = EmbeddedValues.ReadInt32(36) <> 0
            '
            '_infoLabel
            '
            Me._infoLabel.Font = New Font(EmbeddedText.ReadString(83), EmbeddedValues.ReadSingle(40), CType(EmbeddedValues.ReadInt32(44), FontStyle), CType(EmbeddedValues.ReadInt32(48), GraphicsUnit), CByte(EmbeddedValues.ReadInt32(52)))
            Me._infoLabel.Location = New Point(EmbeddedValues.ReadInt32(56), EmbeddedValues.ReadInt32(60))
            Me._infoLabel.Name = EmbeddedText.ReadString(124)
            Me._infoLabel.Size = New Size(EmbeddedValues.ReadInt32(64), EmbeddedValues.ReadInt32(68))
            Me._infoLabel.TabIndex = EmbeddedValues.ReadInt32(72)
            Me._infoLabel.Text = EmbeddedText.ReadString(137)
            Me._infoLabel.TextAlign = CType(EmbeddedValues.ReadInt32(76), ContentAlignment)
            '
            'Main_Form
            '
            Me.AutoScaleDimensions = New SizeF(EmbeddedValues.ReadSingle(80), EmbeddedValues.ReadSingle(84))
            Me.AutoScaleMode = CType(EmbeddedValues.ReadInt32(88), AutoScaleMode)
            Me.ClientSize = New Size(EmbeddedValues.ReadInt32(92), EmbeddedValues.ReadInt32(96))
            Me.Controls.Add(Me._infoLabel)
            Me.Icon = CType(resources.GetObject(EmbeddedText.ReadString(216)), Icon)
            Me.MaximizeBox = EmbeddedValues.ReadInt32(100) <> 0
            Me.Name = EmbeddedText.ReadString(237)
            Me.StartPosition = CType(EmbeddedValues.ReadInt32(104), FormStartPosition)
            Me.Text = EmbeddedText.ReadString(256)
            Me.ResumeLayout(EmbeddedValues.ReadInt32(108) <> 0)
        End Sub

        Public Sub Main_FormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
            ' The body runs only when IsDisposed, taken as 0 or 1, differs from the embedded
            ' value. Otherwise only the final Close runs.
            If If(Me.IsDisposed, 1, 0) <> EmbeddedValues.ReadInt32(112) Then
                ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one, so the suffix
                ' appended to the title depends on the process bitness.
                If IntPtr.Size = EmbeddedValues.ReadInt32(116) Then
                    Me.Text = Me.Text & EmbeddedText.ReadString(307)
                ElseIf IntPtr.Size = EmbeddedValues.ReadInt32(120) Then
                    Me.Text = Me.Text & EmbeddedText.ReadString(316)
                End If
                Me.ShowInTaskbar = EmbeddedValues.ReadInt32(124) <> 0
                ' UserConfirmed is set before LoadConfiguration so the check below sees only what
                ' that call leaves in it.
                PcbHelpers.UserConfirmed = EmbeddedValues.ReadInt32(128) <> 0
                PcbHelpers.LoadConfiguration()
                If If(PcbHelpers.UserConfirmed, 1, 0) = EmbeddedValues.ReadInt32(132) Then
                    MsgBox(EmbeddedText.ReadString(325), CType(EmbeddedValues.ReadInt32(136), MsgBoxStyle), ObjectHolder.Value)
                    ' Exit Sub keeps OpenDocument from running after a configuration failure.
                    Me.Close()
                    Exit Sub
                End If
                PcbHelpers.OpenDocument()
                If If(PcbHelpers.UserConfirmed, 1, 0) = EmbeddedValues.ReadInt32(140) Then
                    MsgBox(EmbeddedText.ReadString(471), CType(EmbeddedValues.ReadInt32(144), MsgBoxStyle), ObjectHolder.Value)
                    Me.Close()
                End If
                ' Here the connected GUI is stored in PcbHelpers.PcbGui, read from PcbApplication
                ' before the form is disposed.
                If If(PcbHelpers.ShouldRetry, 1, 0) <> EmbeddedValues.ReadInt32(148) Then
                    PcbHelpers.UserConfirmed = EmbeddedValues.ReadInt32(152) <> 0
                    mod_public_items.side_exit = EmbeddedValues.ReadInt32(156) <> 0
                    PcbHelpers.PcbGui = PcbHelpers.PcbApplication.Gui
                    Me.Dispose()
                End If
            End If
            Me.Close()
        End Sub

        ''' <summary>
        ''' Each exit returns an embedded Boolean, and every rejecting branch shows a message before
        ''' returning.
        ''' </summary>
        Public Function get_license() As Boolean
            Dim hash As String = Nothing
            Dim publicKey As String = EmbeddedText.ReadString(560)
            Dim parts() As String
            Dim licenseFolder, licenseFile, licenseText, expectedHash, applicationId As String
            Dim hashBytes() As Byte
            Dim sha As SHA512CryptoServiceProvider = New SHA512CryptoServiceProvider()
            Dim lines As ArrayList = New ArrayList()
            licenseText = ""
            ' The license folder is a special-folder path with an embedded suffix. If the folder
            ' or file is missing, licenseText stays empty.
            licenseFolder = Environment.GetFolderPath(CType(EmbeddedValues.ReadInt32(160), Environment.SpecialFolder)) & EmbeddedText.ReadString(1618)
            Dim index As Integer
            Dim license As LicenseClient
            If Directory.Exists(licenseFolder) Then
                licenseFile = licenseFolder & EmbeddedText.ReadString(1637)
                If File.Exists(licenseFile) Then
                    lines = PcbHelpers.ReadLinesToList(licenseFile)
                    For index = EmbeddedValues.ReadInt32(168) To lines.Count - EmbeddedValues.ReadInt32(164) Step EmbeddedValues.ReadInt32(192)
                        ' InStr returns a 1-based position, or 0 when the marker is absent. Every
                        ' matching line overwrites licenseText, so the last match visited wins.
                        If InStr(CStr(lines(index)), EmbeddedText.ReadString(1680), CType(EmbeddedValues.ReadInt32(172), CompareMethod)) = EmbeddedValues.ReadInt32(176) Then
                            parts = Split(CStr(lines(index)), EmbeddedText.ReadString(1699), EmbeddedValues.ReadInt32(180), CType(EmbeddedValues.ReadInt32(184), CompareMethod))
                            licenseText = parts(EmbeddedValues.ReadInt32(188))
                        End If
                    Next
                End If
            End If

            ' An empty result covers a missing folder, a missing file, no matching line, or an
            ' empty selected part.
            If licenseText = "" Then
                MsgBox(EmbeddedText.ReadString(1702), CType(EmbeddedValues.ReadInt32(204), MsgBoxStyle), ObjectHolder.Value)
                Return EmbeddedValues.ReadInt32(208) <> 0
            Else
                license = New LicenseClient(licenseText, publicKey)
                ' An empty MachineHash means the license carries no hash, and it is rejected
                ' before the status is read.
                If license.MachineHash <> "" Then
                    expectedHash = license.MachineHash
                    applicationId = Application.ProductName
                    ' SHA-512 yields 64 bytes, each formatted and appended. hash starts as
                    ' Nothing, which VB concatenation treats as empty.
                    hashBytes = sha.ComputeHash(Encoding.UTF8.GetBytes(applicationId))
                    For Each hashByte As Byte In hashBytes
                        hash = hash & hashByte.ToString(EmbeddedText.ReadString(1906))
                    Next
                    If hash <> expectedHash Then
                        MessageBox.Show(Me, EmbeddedText.ReadString(1911), EmbeddedText.ReadString(1984), CType(EmbeddedValues.ReadInt32(236), MessageBoxButtons), CType(EmbeddedValues.ReadInt32(240), MessageBoxIcon))
                        Return EmbeddedValues.ReadInt32(244) <> 0
                    End If
                Else
                    MessageBox.Show(Me, EmbeddedText.ReadString(2017), EmbeddedText.ReadString(1984), CType(EmbeddedValues.ReadInt32(248), MessageBoxButtons), CType(EmbeddedValues.ReadInt32(252), MessageBoxIcon))
                    Return EmbeddedValues.ReadInt32(256) <> 0
                End If

                ' The status is read only after the machine hash matched.
                Dim status As LicenseStatus = license.Status
                If status = LicenseStatus.Valid Then
                    ' Even a valid license is rejected when the embedded feature number fails this
                    ' check.
                    If If(license.IsFeatureEnabled(EmbeddedValues.ReadInt32(288)), 1, 0) = EmbeddedValues.ReadInt32(292) Then
                        MessageBox.Show(Me, EmbeddedText.ReadString(2180), EmbeddedText.ReadString(1984), CType(EmbeddedValues.ReadInt32(296), MessageBoxButtons), CType(EmbeddedValues.ReadInt32(300), MessageBoxIcon))
                        Return EmbeddedValues.ReadInt32(304) <> 0
                    End If
                    ' On success the title gains the product name and the expiration date.
                    Me.Text = Me.Text & EmbeddedText.ReadString(2267) & applicationId & EmbeddedText.ReadString(2304) & license.ExpirationDate.ToString(EmbeddedText.ReadString(2325))
                    Return EmbeddedValues.ReadInt32(332) <> 0
                ElseIf status = CType(EmbeddedValues.ReadInt32(260), LicenseStatus) Then
                    MessageBox.Show(Me, EmbeddedText.ReadString(2076), EmbeddedText.ReadString(1984), CType(EmbeddedValues.ReadInt32(264), MessageBoxButtons), CType(EmbeddedValues.ReadInt32(268), MessageBoxIcon))
                    Return EmbeddedValues.ReadInt32(272) <> 0
                Else
                    MessageBox.Show(Me, EmbeddedText.ReadString(2127), EmbeddedText.ReadString(1984), CType(EmbeddedValues.ReadInt32(276), MessageBoxButtons), CType(EmbeddedValues.ReadInt32(280), MessageBoxIcon))
                    Return EmbeddedValues.ReadInt32(284) <> 0
                End If
            End If
        End Function
    End Class
End Namespace
