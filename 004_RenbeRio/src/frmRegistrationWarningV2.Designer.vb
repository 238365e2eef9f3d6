<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegistrationWarningV2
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
        Me.txtRegistration = New System.Windows.Forms.TextBox()
        Me.txtRegistration2 = New System.Windows.Forms.TextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtRegistration
        '
        Me.txtRegistration.Location = New System.Drawing.Point(12, 12)
        Me.txtRegistration.Multiline = True
        Me.txtRegistration.Name = "txtRegistration"
        Me.txtRegistration.ReadOnly = True
        Me.txtRegistration.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRegistration.Size = New System.Drawing.Size(460, 90)
        Me.txtRegistration.TabIndex = 0
        '
        'txtRegistration2
        '
        Me.txtRegistration2.Location = New System.Drawing.Point(12, 108)
        Me.txtRegistration2.Multiline = True
        Me.txtRegistration2.Name = "txtRegistration2"
        Me.txtRegistration2.ReadOnly = True
        Me.txtRegistration2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRegistration2.Size = New System.Drawing.Size(460, 140)
        Me.txtRegistration2.TabIndex = 1
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(12, 262)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(180, 17)
        Me.CheckBox1.TabIndex = 2
        Me.CheckBox1.Text = "Don't show this warning again"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(372, 256)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(100, 28)
        Me.ButtonOK.TabIndex = 3
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'frmRegistrationWarningV2
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 296)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.txtRegistration2)
        Me.Controls.Add(Me.txtRegistration)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegistrationWarningV2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmRegistrationWarningV2"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtRegistration As System.Windows.Forms.TextBox
    Friend WithEvents txtRegistration2 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
End Class
