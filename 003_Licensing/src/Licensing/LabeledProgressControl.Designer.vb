Namespace Licensing
Partial Class LabeledProgressControl
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Private lblCaption As System.Windows.Forms.Label
    Private pbProgress As System.Windows.Forms.ProgressBar

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCaption.Location = New System.Drawing.Point(9, 10)
        Me.lblCaption.Name = ResourceStrings.DecodeString(37424)
        Me.lblCaption.Size = New System.Drawing.Size(179, 34)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = ResourceStrings.DecodeString(37445)
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbProgress
        '
        Me.pbProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbProgress.Location = New System.Drawing.Point(9, 45)
        Me.pbProgress.Name = ResourceStrings.DecodeString(37456)
        Me.pbProgress.Size = New System.Drawing.Size(179, 20)
        Me.pbProgress.TabIndex = 1
        '
        'LabeledProgressControl
        '
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.lblCaption)
        Me.Name = ResourceStrings.DecodeString(37463)
        Me.Size = New System.Drawing.Size(201, 78)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
