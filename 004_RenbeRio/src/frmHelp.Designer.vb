<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHelp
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
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHelp))
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox()
    Me.inpSearch = New System.Windows.Forms.TextBox()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.txtLine2 = New System.Windows.Forms.Label()
    Me.ListBox1 = New System.Windows.Forms.ListBox()
    Me.Button1 = New System.Windows.Forms.Button()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.ListBox2 = New System.Windows.Forms.ListBox()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.GroupBox1.SuspendLayout()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.GroupBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.GroupBox2)
    Me.GroupBox1.Controls.Add(Me.PictureBox1)
    Me.GroupBox1.Controls.Add(Me.inpSearch)
    Me.GroupBox1.Controls.Add(Me.Label1)
    Me.GroupBox1.Controls.Add(Me.txtLine2)
    Me.GroupBox1.Controls.Add(Me.ListBox1)
    Me.GroupBox1.Location = New System.Drawing.Point(4, 5)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(469, 411)
    Me.GroupBox1.TabIndex = 1
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "Available example templates (Double click to open example below):"
    '
    'PictureBox1
    '
    Me.PictureBox1.ErrorImage = CType(resources.GetObject("PictureBox1.ErrorImage"), System.Drawing.Image)
    Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
    Me.PictureBox1.Location = New System.Drawing.Point(446, 3)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(14, 14)
    Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.PictureBox1.TabIndex = 45
    Me.PictureBox1.TabStop = False
    '
    'inpSearch
    '
    Me.inpSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.inpSearch.Location = New System.Drawing.Point(385, -1)
    Me.inpSearch.Name = "inpSearch"
    Me.inpSearch.Size = New System.Drawing.Size(78, 20)
    Me.inpSearch.TabIndex = 0
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(340, 2)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(44, 13)
    Me.Label1.TabIndex = 4
    Me.Label1.Text = "Search:"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'txtLine2
    '
    Me.txtLine2.Location = New System.Drawing.Point(82, 387)
    Me.txtLine2.Name = "txtLine2"
    Me.txtLine2.Size = New System.Drawing.Size(302, 21)
    Me.txtLine2.TabIndex = 9
    Me.txtLine2.Text = "Double click, on above list, to select template"
    Me.txtLine2.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'ListBox1
    '
    Me.ListBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ListBox1.FormattingEnabled = True
    Me.ListBox1.ItemHeight = 15
    Me.ListBox1.Location = New System.Drawing.Point(6, 19)
    Me.ListBox1.Name = "ListBox1"
    Me.ListBox1.Size = New System.Drawing.Size(457, 364)
    Me.ListBox1.TabIndex = 1
    '
    'Button1
    '
    Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Button1.Location = New System.Drawing.Point(189, 422)
    Me.Button1.Name = "Button1"
    Me.Button1.Size = New System.Drawing.Size(104, 33)
    Me.Button1.TabIndex = 2
    Me.Button1.Text = "Cancel"
    Me.Button1.UseVisualStyleBackColor = True
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.ListBox2)
    Me.GroupBox2.Location = New System.Drawing.Point(415, 48)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(469, 100)
    Me.GroupBox2.TabIndex = 3
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "Current Help Topic (Double click to open topic below):"
    Me.GroupBox2.Visible = False
    '
    'ListBox2
    '
    Me.ListBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ListBox2.FormattingEnabled = True
    Me.ListBox2.ItemHeight = 15
    Me.ListBox2.Location = New System.Drawing.Point(6, 19)
    Me.ListBox2.Name = "ListBox2"
    Me.ListBox2.Size = New System.Drawing.Size(457, 79)
    Me.ListBox2.TabIndex = 2
    '
    'Timer1
    '
    Me.Timer1.Interval = 200
    '
    'frmHelp
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.Button1
    Me.ClientSize = New System.Drawing.Size(480, 460)
    Me.Controls.Add(Me.Button1)
    Me.Controls.Add(Me.GroupBox1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmHelp"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Help"
    Me.TopMost = True
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox1.PerformLayout()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.GroupBox2.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
  Friend WithEvents Button1 As System.Windows.Forms.Button
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
  Friend WithEvents txtLine2 As System.Windows.Forms.Label
  Friend WithEvents inpSearch As System.Windows.Forms.TextBox
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents PictureBox1 As PictureBox
End Class
