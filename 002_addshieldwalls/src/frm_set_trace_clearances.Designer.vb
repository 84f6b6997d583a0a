<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_set_trace_clearances
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbo_net_classes = New System.Windows.Forms.ComboBox
        Me.lbl_net_class_names = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.lbl_clearance_value = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cbo_net_classes
        '
        Me.cbo_net_classes.FormattingEnabled = True
        Me.cbo_net_classes.Location = New System.Drawing.Point(26, 43)
        Me.cbo_net_classes.Name = "cbo_net_classes"
        Me.cbo_net_classes.Size = New System.Drawing.Size(325, 24)
        Me.cbo_net_classes.TabIndex = 0
        '
        'lbl_net_class_names
        '
        Me.lbl_net_class_names.AutoSize = True
        Me.lbl_net_class_names.Location = New System.Drawing.Point(23, 23)
        Me.lbl_net_class_names.Name = "lbl_net_class_names"
        Me.lbl_net_class_names.Size = New System.Drawing.Size(72, 17)
        Me.lbl_net_class_names.TabIndex = 1
        Me.lbl_net_class_names.Text = "Net Class:"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(382, 44)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(106, 22)
        Me.TextBox1.TabIndex = 2
        '
        'lbl_clearance_value
        '
        Me.lbl_clearance_value.AutoSize = True
        Me.lbl_clearance_value.Location = New System.Drawing.Point(379, 23)
        Me.lbl_clearance_value.Name = "lbl_clearance_value"
        Me.lbl_clearance_value.Size = New System.Drawing.Size(76, 17)
        Me.lbl_clearance_value.TabIndex = 3
        Me.lbl_clearance_value.Text = "Clearance:"
        '
        'frm_set_trace_clearances
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(557, 174)
        Me.Controls.Add(Me.lbl_clearance_value)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.lbl_net_class_names)
        Me.Controls.Add(Me.cbo_net_classes)
        Me.Name = "frm_set_trace_clearances"
        Me.Text = "Net Class to Shield Clearance Overrides"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbo_net_classes As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_net_class_names As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lbl_clearance_value As System.Windows.Forms.Label
End Class
