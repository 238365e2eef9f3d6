<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTagsWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTagsWindow))
        Me.ListBox3 = New System.Windows.Forms.ListBox()
        Me.Button86 = New System.Windows.Forms.Button()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.InpSearch = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer5 = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtLine1 = New System.Windows.Forms.Label()
        Me.txtExtraInfo = New System.Windows.Forms.Label()
        Me.txtLine2e = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ButtonSetValue = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.CheckBoxDontTrim = New System.Windows.Forms.CheckBox()
        Me.LabelSearchTitle = New System.Windows.Forms.Label()
        Me.ButtonCopyFormula = New System.Windows.Forms.Button()
        Me.CheckSetFormula = New System.Windows.Forms.CheckBox()
        Me.TextBoxSetValue = New System.Windows.Forms.TextBox()
        Me.CheckSetValue = New System.Windows.Forms.CheckBox()
        Me.CheckBlank = New System.Windows.Forms.CheckBox()
        Me.LabelOnClearTitle = New System.Windows.Forms.Label()
        Me.CheckBoxInCell = New System.Windows.Forms.CheckBox()
        Me.ButtonDeleteTag = New System.Windows.Forms.Button()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.tagLine2 = New System.Windows.Forms.Label()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListBox3
        '
        Me.ListBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ListBox3.FormattingEnabled = True
        Me.ListBox3.ItemHeight = 15
        Me.ListBox3.Location = New System.Drawing.Point(2, 9)
        Me.ListBox3.Name = "ListBox3"
        Me.ListBox3.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox3.Size = New System.Drawing.Size(160, 334)
        Me.ListBox3.TabIndex = 2
        '
        'Button86
        '
        Me.Button86.Image = CType(resources.GetObject("Button86.Image"), System.Drawing.Image)
        Me.Button86.Location = New System.Drawing.Point(140, -1)
        Me.Button86.Name = "Button86"
        Me.Button86.Size = New System.Drawing.Size(26, 26)
        Me.Button86.TabIndex = 34
        Me.Button86.Text = "..."
        Me.Button86.UseVisualStyleBackColor = True
        '
        'ListBox2
        '
        Me.ListBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.ItemHeight = 15
        Me.ListBox2.Location = New System.Drawing.Point(2, 9)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox2.Size = New System.Drawing.Size(163, 334)
        Me.ListBox2.TabIndex = 2
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 10000
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ListBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(165, 351)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Main"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 15
        Me.ListBox1.Location = New System.Drawing.Point(2, 9)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox1.Size = New System.Drawing.Size(163, 334)
        Me.ListBox1.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.InpSearch)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Button86)
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Location = New System.Drawing.Point(0, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(179, 445)
        Me.Panel1.TabIndex = 41
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(116, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(14, 14)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 44
        Me.PictureBox1.TabStop = False
        '
        'InpSearch
        '
        Me.InpSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.InpSearch.Location = New System.Drawing.Point(68, 2)
        Me.InpSearch.Name = "InpSearch"
        Me.InpSearch.Size = New System.Drawing.Size(66, 20)
        Me.InpSearch.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "Search:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(3, 26)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(173, 377)
        Me.TabControl1.TabIndex = 12
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ListBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(165, 351)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Header"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ListBox3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(165, 351)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Budget"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList2
        '
        Me.ImageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList2.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage4)
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Location = New System.Drawing.Point(2, 2)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(190, 615)
        Me.TabControl2.TabIndex = 43
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Panel2)
        Me.TabPage4.Controls.Add(Me.Panel1)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(182, 589)
        Me.TabPage4.TabIndex = 0
        Me.TabPage4.Text = "Insert Tags"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.Button3)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.txtLine1)
        Me.Panel2.Controls.Add(Me.txtExtraInfo)
        Me.Panel2.Controls.Add(Me.txtLine2e)
        Me.Panel2.Location = New System.Drawing.Point(3, 402)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(176, 168)
        Me.Panel2.TabIndex = 43
        '
        'Button3
        '
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Location = New System.Drawing.Point(89, 111)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(70, 25)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "Insert Tags"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Location = New System.Drawing.Point(15, 111)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(70, 25)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Hide"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtLine1
        '
        Me.txtLine1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLine1.Location = New System.Drawing.Point(0, 8)
        Me.txtLine1.Name = "txtLine1"
        Me.txtLine1.Size = New System.Drawing.Size(170, 14)
        Me.txtLine1.TabIndex = 7
        Me.txtLine1.Text = "txtLine1"
        '
        'txtExtraInfo
        '
        Me.txtExtraInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExtraInfo.ForeColor = System.Drawing.Color.Blue
        Me.txtExtraInfo.Location = New System.Drawing.Point(2, 139)
        Me.txtExtraInfo.Name = "txtExtraInfo"
        Me.txtExtraInfo.Size = New System.Drawing.Size(171, 24)
        Me.txtExtraInfo.TabIndex = 36
        Me.txtExtraInfo.Text = "more info"
        Me.txtExtraInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.txtExtraInfo.Visible = False
        '
        'txtLine2e
        '
        Me.txtLine2e.Location = New System.Drawing.Point(1, 22)
        Me.txtLine2e.Name = "txtLine2e"
        Me.txtLine2e.Size = New System.Drawing.Size(174, 92)
        Me.txtLine2e.TabIndex = 8
        Me.txtLine2e.Text = "txtLine1"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.ButtonSetValue)
        Me.TabPage5.Controls.Add(Me.Button2)
        Me.TabPage5.Controls.Add(Me.CheckBoxDontTrim)
        Me.TabPage5.Controls.Add(Me.LabelSearchTitle)
        Me.TabPage5.Controls.Add(Me.ButtonCopyFormula)
        Me.TabPage5.Controls.Add(Me.CheckSetFormula)
        Me.TabPage5.Controls.Add(Me.TextBoxSetValue)
        Me.TabPage5.Controls.Add(Me.CheckSetValue)
        Me.TabPage5.Controls.Add(Me.CheckBlank)
        Me.TabPage5.Controls.Add(Me.LabelOnClearTitle)
        Me.TabPage5.Controls.Add(Me.CheckBoxInCell)
        Me.TabPage5.Controls.Add(Me.ButtonDeleteTag)
        Me.TabPage5.Controls.Add(Me.WebBrowser1)
        Me.TabPage5.Controls.Add(Me.tagLine2)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(182, 589)
        Me.TabPage5.TabIndex = 1
        Me.TabPage5.Text = "Current Tag Properties"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ButtonSetValue
        '
        Me.ButtonSetValue.Location = New System.Drawing.Point(129, 493)
        Me.ButtonSetValue.Name = "ButtonSetValue"
        Me.ButtonSetValue.Size = New System.Drawing.Size(40, 21)
        Me.ButtonSetValue.TabIndex = 23
        Me.ButtonSetValue.Text = "Set"
        Me.ButtonSetValue.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.Location = New System.Drawing.Point(143, 379)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(26, 26)
        Me.Button2.TabIndex = 35
        Me.Button2.Text = "..."
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CheckBoxDontTrim
        '
        Me.CheckBoxDontTrim.AutoSize = True
        Me.CheckBoxDontTrim.Location = New System.Drawing.Point(18, 396)
        Me.CheckBoxDontTrim.Name = "CheckBoxDontTrim"
        Me.CheckBoxDontTrim.Size = New System.Drawing.Size(74, 17)
        Me.CheckBoxDontTrim.TabIndex = 24
        Me.CheckBoxDontTrim.Text = "Don't Trim"
        Me.CheckBoxDontTrim.UseVisualStyleBackColor = True
        '
        'LabelSearchTitle
        '
        Me.LabelSearchTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSearchTitle.Location = New System.Drawing.Point(6, 379)
        Me.LabelSearchTitle.Name = "LabelSearchTitle"
        Me.LabelSearchTitle.Size = New System.Drawing.Size(156, 14)
        Me.LabelSearchTitle.TabIndex = 22
        Me.LabelSearchTitle.Text = "Options:"
        '
        'ButtonCopyFormula
        '
        Me.ButtonCopyFormula.Location = New System.Drawing.Point(37, 537)
        Me.ButtonCopyFormula.Name = "ButtonCopyFormula"
        Me.ButtonCopyFormula.Size = New System.Drawing.Size(132, 21)
        Me.ButtonCopyFormula.TabIndex = 21
        Me.ButtonCopyFormula.Text = "Store Current Formula"
        Me.ButtonCopyFormula.UseVisualStyleBackColor = True
        '
        'CheckSetFormula
        '
        Me.CheckSetFormula.AutoSize = True
        Me.CheckSetFormula.Location = New System.Drawing.Point(18, 518)
        Me.CheckSetFormula.Name = "CheckSetFormula"
        Me.CheckSetFormula.Size = New System.Drawing.Size(94, 17)
        Me.CheckSetFormula.TabIndex = 20
        Me.CheckSetFormula.Text = "Set to Formula"
        Me.CheckSetFormula.UseVisualStyleBackColor = True
        '
        'TextBoxSetValue
        '
        Me.TextBoxSetValue.Location = New System.Drawing.Point(37, 494)
        Me.TextBoxSetValue.Name = "TextBoxSetValue"
        Me.TextBoxSetValue.Size = New System.Drawing.Size(94, 20)
        Me.TextBoxSetValue.TabIndex = 19
        '
        'CheckSetValue
        '
        Me.CheckSetValue.AutoSize = True
        Me.CheckSetValue.Location = New System.Drawing.Point(18, 476)
        Me.CheckSetValue.Name = "CheckSetValue"
        Me.CheckSetValue.Size = New System.Drawing.Size(87, 17)
        Me.CheckSetValue.TabIndex = 18
        Me.CheckSetValue.Text = "Set to Value:"
        Me.CheckSetValue.UseVisualStyleBackColor = True
        '
        'CheckBlank
        '
        Me.CheckBlank.AutoSize = True
        Me.CheckBlank.Location = New System.Drawing.Point(18, 456)
        Me.CheckBlank.Name = "CheckBlank"
        Me.CheckBlank.Size = New System.Drawing.Size(53, 17)
        Me.CheckBlank.TabIndex = 17
        Me.CheckBlank.Text = "Blank"
        Me.CheckBlank.UseVisualStyleBackColor = True
        '
        'LabelOnClearTitle
        '
        Me.LabelOnClearTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelOnClearTitle.Location = New System.Drawing.Point(6, 436)
        Me.LabelOnClearTitle.Name = "LabelOnClearTitle"
        Me.LabelOnClearTitle.Size = New System.Drawing.Size(156, 14)
        Me.LabelOnClearTitle.TabIndex = 16
        Me.LabelOnClearTitle.Text = "On [Clear] button"
        '
        'CheckBoxInCell
        '
        Me.CheckBoxInCell.AutoSize = True
        Me.CheckBoxInCell.Location = New System.Drawing.Point(18, 416)
        Me.CheckBoxInCell.Name = "CheckBoxInCell"
        Me.CheckBoxInCell.Size = New System.Drawing.Size(134, 17)
        Me.CheckBoxInCell.TabIndex = 15
        Me.CheckBoxInCell.Text = "Allow In-Cell Searching"
        Me.CheckBoxInCell.UseVisualStyleBackColor = True
        '
        'ButtonDeleteTag
        '
        Me.ButtonDeleteTag.Location = New System.Drawing.Point(9, 566)
        Me.ButtonDeleteTag.Name = "ButtonDeleteTag"
        Me.ButtonDeleteTag.Size = New System.Drawing.Size(160, 21)
        Me.ButtonDeleteTag.TabIndex = 11
        Me.ButtonDeleteTag.Text = "Delete Current Tag"
        Me.ButtonDeleteTag.UseVisualStyleBackColor = True
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser1.Location = New System.Drawing.Point(3, -4)
        Me.WebBrowser1.Margin = New System.Windows.Forms.Padding(0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(176, 338)
        Me.WebBrowser1.TabIndex = 14
        '
        'tagLine2
        '
        Me.tagLine2.Location = New System.Drawing.Point(3, 197)
        Me.tagLine2.Name = "tagLine2"
        Me.tagLine2.Size = New System.Drawing.Size(166, 82)
        Me.tagLine2.TabIndex = 10
        Me.tagLine2.Text = "tagLine1"
        '
        'frmTagsWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(269, 703)
        Me.Controls.Add(Me.TabControl2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTagsWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "WelneNex Tags"
        Me.TopMost = True
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents Button86 As System.Windows.Forms.Button
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents InpSearch As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtLine1 As System.Windows.Forms.Label
    Friend WithEvents txtExtraInfo As System.Windows.Forms.Label
    Friend WithEvents txtLine2e As System.Windows.Forms.Label
    Friend WithEvents tagLine2 As System.Windows.Forms.Label
    Friend WithEvents ButtonDeleteTag As System.Windows.Forms.Button
    Friend WithEvents CheckBoxInCell As System.Windows.Forms.CheckBox
    Friend WithEvents LabelSearchTitle As System.Windows.Forms.Label
    Friend WithEvents ButtonCopyFormula As System.Windows.Forms.Button
    Friend WithEvents CheckSetFormula As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxSetValue As System.Windows.Forms.TextBox
    Friend WithEvents CheckSetValue As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBlank As System.Windows.Forms.CheckBox
    Friend WithEvents LabelOnClearTitle As System.Windows.Forms.Label
    Friend WithEvents ButtonSetValue As System.Windows.Forms.Button
    Friend WithEvents CheckBoxDontTrim As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
End Class
