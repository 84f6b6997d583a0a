Partial Class frm_help
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private txt_1 As System.Windows.Forms.TextBox
    Private label1 As System.Windows.Forms.Label
    Private cmd_close As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.cmd_close = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.txt_1 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()

        '
        'cmd_close
        '
        Me.cmd_close.Location = New System.Drawing.Point(229, 519)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.Size = New System.Drawing.Size(78, 27)
        Me.cmd_close.TabIndex = 0
        Me.cmd_close.Text = "OK"
        Me.cmd_close.UseVisualStyleBackColor = True
        AddHandler Me.cmd_close.Click, AddressOf Me.Cmd_closeClick

        '
        'label1
        '
        Me.label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.Location = New System.Drawing.Point(212, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(95, 23)
        Me.label1.TabIndex = 1
        Me.label1.Text = "Phonebook"

        '
        'txt_1
        '
        Me.txt_1.BackColor = System.Drawing.SystemColors.Control
        Me.txt_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_1.Location = New System.Drawing.Point(12, 35)
        Me.txt_1.Multiline = True
        Me.txt_1.Name = "txt_1"
        Me.txt_1.Size = New System.Drawing.Size(506, 478)
        Me.txt_1.TabIndex = 2
        Me.txt_1.Text = "Inital Text"

        '
        'frm_help
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(539, 558)
        Me.Controls.Add(Me.txt_1)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.cmd_close)
        Me.Name = "frm_help"
        Me.Text = "Phonebook Help"
        AddHandler Me.Load, AddressOf Me.Frm_helpLoad
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
