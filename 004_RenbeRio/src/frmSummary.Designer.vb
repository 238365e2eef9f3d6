<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSummary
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSummary))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButtonPlus = New System.Windows.Forms.Button()
        Me.ButtonMinus = New System.Windows.Forms.Button()
        Me.InpDontShowAgain = New System.Windows.Forms.CheckBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.LabelGross = New System.Windows.Forms.Label()
        Me.ButtonReview = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(171, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(122, 24)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(316, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(122, 24)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Post Transaction"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(6, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(597, 20)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Double click, on above list, to select import type"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(4, 3)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(594, 425)
        Me.WebBrowser1.TabIndex = 13
        '
        'Button3
        '
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Location = New System.Drawing.Point(9, 5)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(78, 24)
        Me.Button3.TabIndex = 14
        Me.Button3.Text = "Cancel ALL"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Panel1.Controls.Add(Me.ButtonReview)
        Me.Panel1.Controls.Add(Me.ButtonPlus)
        Me.Panel1.Controls.Add(Me.ButtonMinus)
        Me.Panel1.Controls.Add(Me.InpDontShowAgain)
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.LabelGross)
        Me.Panel1.Location = New System.Drawing.Point(4, 434)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(594, 54)
        Me.Panel1.TabIndex = 15
        '
        'ButtonPlus
        '
        Me.ButtonPlus.Location = New System.Drawing.Point(569, 32)
        Me.ButtonPlus.Name = "ButtonPlus"
        Me.ButtonPlus.Size = New System.Drawing.Size(20, 20)
        Me.ButtonPlus.TabIndex = 19
        Me.ButtonPlus.Text = "+"
        Me.ButtonPlus.UseVisualStyleBackColor = True
        '
        'ButtonMinus
        '
        Me.ButtonMinus.Location = New System.Drawing.Point(550, 32)
        Me.ButtonMinus.Name = "ButtonMinus"
        Me.ButtonMinus.Size = New System.Drawing.Size(20, 20)
        Me.ButtonMinus.TabIndex = 18
        Me.ButtonMinus.Text = "-"
        Me.ButtonMinus.UseVisualStyleBackColor = True
        '
        'InpDontShowAgain
        '
        Me.InpDontShowAgain.AutoSize = True
        Me.InpDontShowAgain.Location = New System.Drawing.Point(474, 11)
        Me.InpDontShowAgain.Name = "InpDontShowAgain"
        Me.InpDontShowAgain.Size = New System.Drawing.Size(102, 17)
        Me.InpDontShowAgain.TabIndex = 16
        Me.InpDontShowAgain.Text = "Don't Ask Again"
        Me.InpDontShowAgain.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button4.Location = New System.Drawing.Point(241, 5)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(122, 24)
        Me.Button4.TabIndex = 15
        Me.Button4.Text = "OK"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'LabelGross
        '
        Me.LabelGross.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelGross.Location = New System.Drawing.Point(266, 36)
        Me.LabelGross.Name = "LabelGross"
        Me.LabelGross.Size = New System.Drawing.Size(281, 18)
        Me.LabelGross.TabIndex = 17
        Me.LabelGross.Text = "Label1"
        Me.LabelGross.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ButtonReview
        '
        Me.ButtonReview.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonReview.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonReview.Location = New System.Drawing.Point(93, 23)
        Me.ButtonReview.Name = "ButtonReview"
        Me.ButtonReview.Size = New System.Drawing.Size(98, 25)
        Me.ButtonReview.TabIndex = 20
        Me.ButtonReview.Text = "Review"
        Me.ButtonReview.UseVisualStyleBackColor = True
        Me.ButtonReview.Visible = False
        '
        'frmSummary
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(605, 494)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmSummary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmSummary"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents InpDontShowAgain As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonPlus As System.Windows.Forms.Button
    Friend WithEvents ButtonMinus As System.Windows.Forms.Button
    Friend WithEvents LabelGross As System.Windows.Forms.Label
    Friend WithEvents ButtonReview As System.Windows.Forms.Button
End Class
