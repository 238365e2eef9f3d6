<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtractQuestion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExtractQuestion))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.CheckBoxSort = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button68 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtRegistration = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.CheckResizeCols = New System.Windows.Forms.CheckBox()
        Me.InpTextCriteria = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(124, 139)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(162, 46)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "&Overwrite All"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(309, 174)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(162, 46)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "&Add to existing"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(66, 63)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'CheckBoxSort
        '
        Me.CheckBoxSort.AutoSize = True
        Me.CheckBoxSort.Location = New System.Drawing.Point(126, 191)
        Me.CheckBoxSort.Name = "CheckBoxSort"
        Me.CheckBoxSort.Size = New System.Drawing.Size(143, 17)
        Me.CheckBoxSort.TabIndex = 5
        Me.CheckBoxSort.Text = "Sort by code after writing"
        Me.CheckBoxSort.UseVisualStyleBackColor = True
        Me.CheckBoxSort.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button68)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtRegistration)
        Me.GroupBox1.Location = New System.Drawing.Point(84, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(306, 88)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Extract Data Filter:"
        Me.GroupBox1.Visible = False
        '
        'Button68
        '
        Me.Button68.Image = CType(resources.GetObject("Button68.Image"), System.Drawing.Image)
        Me.Button68.Location = New System.Drawing.Point(280, 0)
        Me.Button68.Name = "Button68"
        Me.Button68.Size = New System.Drawing.Size(26, 26)
        Me.Button68.TabIndex = 24
        Me.Button68.Text = "..."
        Me.Button68.UseVisualStyleBackColor = True
        Me.Button68.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(294, 50)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Extract data based on filter criteria in row 2"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtRegistration
        '
        Me.txtRegistration.Location = New System.Drawing.Point(6, 19)
        Me.txtRegistration.Name = "txtRegistration"
        Me.txtRegistration.Size = New System.Drawing.Size(229, 20)
        Me.txtRegistration.TabIndex = 9
        Me.txtRegistration.Text = "Extract data based on filter criteria in row 2"
        Me.txtRegistration.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button3
        '
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Location = New System.Drawing.Point(161, 234)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(85, 26)
        Me.Button3.TabIndex = 11
        Me.Button3.Text = "&Cancel"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'CheckResizeCols
        '
        Me.CheckResizeCols.AutoSize = True
        Me.CheckResizeCols.Location = New System.Drawing.Point(126, 211)
        Me.CheckResizeCols.Name = "CheckResizeCols"
        Me.CheckResizeCols.Size = New System.Drawing.Size(160, 17)
        Me.CheckResizeCols.TabIndex = 12
        Me.CheckResizeCols.Text = "Resize Columns after extract"
        Me.CheckResizeCols.UseVisualStyleBackColor = True
        '
        'InpTextCriteria
        '
        Me.InpTextCriteria.Location = New System.Drawing.Point(177, 100)
        Me.InpTextCriteria.Name = "InpTextCriteria"
        Me.InpTextCriteria.Size = New System.Drawing.Size(55, 20)
        Me.InpTextCriteria.TabIndex = 13
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(48, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(123, 22)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Changed in last"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(238, 103)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 20)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "days (Blank for All)"
        '
        'frmExtractQuestion
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button3
        Me.ClientSize = New System.Drawing.Size(400, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.InpTextCriteria)
        Me.Controls.Add(Me.CheckResizeCols)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CheckBoxSort)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExtractQuestion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmExtractQuestion"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents CheckBoxSort As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckResizeCols As System.Windows.Forms.CheckBox
    Friend WithEvents Button68 As System.Windows.Forms.Button
    Friend WithEvents txtRegistration As System.Windows.Forms.Label
    Friend WithEvents InpTextCriteria As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
End Class
