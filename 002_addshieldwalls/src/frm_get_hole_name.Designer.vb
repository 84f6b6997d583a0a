Partial Class frm_get_hole_name
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private cbo_holes As System.Windows.Forms.ComboBox
    Private lbl_select_hole As System.Windows.Forms.Label
    Private cmd_ok As System.Windows.Forms.Button
    Private Sub InitializeComponent()
        Me.cmd_ok = New System.Windows.Forms.Button
        Me.lbl_select_hole = New System.Windows.Forms.Label
        Me.cbo_holes = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'cmd_ok
        '
        Me.cmd_ok.Location = New System.Drawing.Point(286, 71)
        Me.cmd_ok.Name = "cmd_ok"
        Me.cmd_ok.Size = New System.Drawing.Size(66, 27)
        Me.cmd_ok.TabIndex = 5
        Me.cmd_ok.Text = "OK"
        Me.cmd_ok.UseVisualStyleBackColor = True
        AddHandler Me.cmd_ok.Click, AddressOf Me.Cmd_okClick
        '
        'lbl_select_hole
        '
        Me.lbl_select_hole.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_select_hole.Location = New System.Drawing.Point(10, 20)
        Me.lbl_select_hole.Name = "lbl_select_hole"
        Me.lbl_select_hole.Size = New System.Drawing.Size(246, 20)
        Me.lbl_select_hole.TabIndex = 4
        Me.lbl_select_hole.Text = "Choose a drill to use for the contour:"
        '
        'cbo_holes
        '
        Me.cbo_holes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_holes.FormattingEnabled = True
        Me.cbo_holes.Location = New System.Drawing.Point(6, 42)
        Me.cbo_holes.Name = "cbo_holes"
        Me.cbo_holes.Size = New System.Drawing.Size(346, 23)
        Me.cbo_holes.TabIndex = 3
        '
        'frm_get_hole_name
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(364, 114)
        Me.Controls.Add(Me.cmd_ok)
        Me.Controls.Add(Me.lbl_select_hole)
        Me.Controls.Add(Me.cbo_holes)
        Me.Name = "frm_get_hole_name"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Drill Size"
        AddHandler Me.Load, AddressOf Me.Frm_get_hole_nameLoad
        Me.ResumeLayout(False)

    End Sub

End Class
