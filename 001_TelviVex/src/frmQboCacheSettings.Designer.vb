<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQboCacheSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQboCacheSettings))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBoxCompanies = New System.Windows.Forms.ComboBox()
        Me.accCount = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.accAge = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.accUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.contAge = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.contCount = New System.Windows.Forms.Label()
        Me.contUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.CurAge = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.curCount = New System.Windows.Forms.Label()
        Me.CurUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.itemAge = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.itemCount = New System.Windows.Forms.Label()
        Me.itemUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.taxAge = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.taxCount = New System.Windows.Forms.Label()
        Me.taxUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.ButtonRefreshAll = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button68 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.itemRefreshModeComboBox = New System.Windows.Forms.ComboBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.docCheckBox = New System.Windows.Forms.CheckBox()
        Me.grpCheckBox = New System.Windows.Forms.CheckBox()
        Me.taxCheckBox = New System.Windows.Forms.CheckBox()
        Me.catCheckBox = New System.Windows.Forms.CheckBox()
        Me.itemCheckBox = New System.Windows.Forms.CheckBox()
        Me.ContCheckBox = New System.Windows.Forms.CheckBox()
        Me.curCheckBox = New System.Windows.Forms.CheckBox()
        Me.accCheckBox = New System.Windows.Forms.CheckBox()
        Me.Buttondoc = New System.Windows.Forms.Button()
        Me.docAge = New System.Windows.Forms.Label()
        Me.docCount = New System.Windows.Forms.Label()
        Me.docUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ButtonTrackgrp = New System.Windows.Forms.Button()
        Me.grpAge = New System.Windows.Forms.Label()
        Me.grpCount = New System.Windows.Forms.Label()
        Me.grpUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ButtonTrackCat = New System.Windows.Forms.Button()
        Me.catAge = New System.Windows.Forms.Label()
        Me.catCount = New System.Windows.Forms.Label()
        Me.catUpdateCombo = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ButtonTax = New System.Windows.Forms.Button()
        Me.ButtonItem = New System.Windows.Forms.Button()
        Me.ButtonCur = New System.Windows.Forms.Button()
        Me.ButtonCont = New System.Windows.Forms.Button()
        Me.ButtonAcc = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearAllCachedDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenCacheDirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LabelAPICallLeft = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LabelAccountWarning = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Company:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBoxCompanies
        '
        Me.ComboBoxCompanies.FormattingEnabled = True
        Me.ComboBoxCompanies.Location = New System.Drawing.Point(78, 20)
        Me.ComboBoxCompanies.Name = "ComboBoxCompanies"
        Me.ComboBoxCompanies.Size = New System.Drawing.Size(399, 21)
        Me.ComboBoxCompanies.TabIndex = 1
        '
        'accCount
        '
        Me.accCount.Location = New System.Drawing.Point(58, 56)
        Me.accCount.Name = "accCount"
        Me.accCount.Size = New System.Drawing.Size(54, 13)
        Me.accCount.TabIndex = 3
        Me.accCount.Text = "15"
        Me.accCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(58, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Records"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(130, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(113, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Account (GL)"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(130, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Name"
        '
        'accAge
        '
        Me.accAge.Location = New System.Drawing.Point(225, 56)
        Me.accAge.Name = "accAge"
        Me.accAge.Size = New System.Drawing.Size(81, 18)
        Me.accAge.TabIndex = 3
        Me.accAge.Text = "Company:"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(225, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(63, 16)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Age"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(309, 26)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 13)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Update Every"
        '
        'accUpdateCombo
        '
        Me.accUpdateCombo.FormattingEnabled = True
        Me.accUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.accUpdateCombo.Location = New System.Drawing.Point(312, 53)
        Me.accUpdateCombo.Name = "accUpdateCombo"
        Me.accUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.accUpdateCombo.TabIndex = 1
        '
        'contAge
        '
        Me.contAge.Location = New System.Drawing.Point(225, 83)
        Me.contAge.Name = "contAge"
        Me.contAge.Size = New System.Drawing.Size(81, 18)
        Me.contAge.TabIndex = 7
        Me.contAge.Text = "Company:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(130, 83)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 13)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Contact"
        '
        'contCount
        '
        Me.contCount.Location = New System.Drawing.Point(58, 83)
        Me.contCount.Name = "contCount"
        Me.contCount.Size = New System.Drawing.Size(54, 13)
        Me.contCount.TabIndex = 9
        Me.contCount.Text = "15"
        Me.contCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'contUpdateCombo
        '
        Me.contUpdateCombo.FormattingEnabled = True
        Me.contUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.contUpdateCombo.Location = New System.Drawing.Point(312, 80)
        Me.contUpdateCombo.Name = "contUpdateCombo"
        Me.contUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.contUpdateCombo.TabIndex = 5
        '
        'CurAge
        '
        Me.CurAge.Location = New System.Drawing.Point(225, 110)
        Me.CurAge.Name = "CurAge"
        Me.CurAge.Size = New System.Drawing.Size(81, 18)
        Me.CurAge.TabIndex = 12
        Me.CurAge.Text = "Company:"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(130, 110)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(88, 13)
        Me.Label13.TabIndex = 13
        Me.Label13.Text = "Currency"
        '
        'curCount
        '
        Me.curCount.Location = New System.Drawing.Point(58, 110)
        Me.curCount.Name = "curCount"
        Me.curCount.Size = New System.Drawing.Size(54, 13)
        Me.curCount.TabIndex = 14
        Me.curCount.Text = "15"
        Me.curCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CurUpdateCombo
        '
        Me.CurUpdateCombo.FormattingEnabled = True
        Me.CurUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.CurUpdateCombo.Location = New System.Drawing.Point(312, 107)
        Me.CurUpdateCombo.Name = "CurUpdateCombo"
        Me.CurUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.CurUpdateCombo.TabIndex = 10
        '
        'itemAge
        '
        Me.itemAge.Location = New System.Drawing.Point(225, 243)
        Me.itemAge.Name = "itemAge"
        Me.itemAge.Size = New System.Drawing.Size(81, 18)
        Me.itemAge.TabIndex = 17
        Me.itemAge.Text = "Company:"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(130, 243)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(88, 13)
        Me.Label16.TabIndex = 18
        Me.Label16.Text = "Product"
        '
        'itemCount
        '
        Me.itemCount.Location = New System.Drawing.Point(58, 243)
        Me.itemCount.Name = "itemCount"
        Me.itemCount.Size = New System.Drawing.Size(54, 13)
        Me.itemCount.TabIndex = 19
        Me.itemCount.Text = "15"
        Me.itemCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'itemUpdateCombo
        '
        Me.itemUpdateCombo.FormattingEnabled = True
        Me.itemUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.itemUpdateCombo.Location = New System.Drawing.Point(312, 240)
        Me.itemUpdateCombo.Name = "itemUpdateCombo"
        Me.itemUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.itemUpdateCombo.TabIndex = 15
        '
        'taxAge
        '
        Me.taxAge.Location = New System.Drawing.Point(225, 137)
        Me.taxAge.Name = "taxAge"
        Me.taxAge.Size = New System.Drawing.Size(81, 18)
        Me.taxAge.TabIndex = 22
        Me.taxAge.Text = "Company:"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(130, 137)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(88, 13)
        Me.Label19.TabIndex = 23
        Me.Label19.Text = "Tax"
        '
        'taxCount
        '
        Me.taxCount.Location = New System.Drawing.Point(58, 137)
        Me.taxCount.Name = "taxCount"
        Me.taxCount.Size = New System.Drawing.Size(54, 13)
        Me.taxCount.TabIndex = 24
        Me.taxCount.Text = "15"
        Me.taxCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'taxUpdateCombo
        '
        Me.taxUpdateCombo.FormattingEnabled = True
        Me.taxUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.taxUpdateCombo.Location = New System.Drawing.Point(312, 134)
        Me.taxUpdateCombo.Name = "taxUpdateCombo"
        Me.taxUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.taxUpdateCombo.TabIndex = 20
        '
        'ButtonRefreshAll
        '
        Me.ButtonRefreshAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonRefreshAll.Enabled = False
        Me.ButtonRefreshAll.Location = New System.Drawing.Point(16, 408)
        Me.ButtonRefreshAll.Name = "ButtonRefreshAll"
        Me.ButtonRefreshAll.Size = New System.Drawing.Size(105, 24)
        Me.ButtonRefreshAll.TabIndex = 26
        Me.ButtonRefreshAll.Text = "Refresh Selected"
        Me.ButtonRefreshAll.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button68)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.itemRefreshModeComboBox)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.docCheckBox)
        Me.GroupBox1.Controls.Add(Me.grpCheckBox)
        Me.GroupBox1.Controls.Add(Me.taxCheckBox)
        Me.GroupBox1.Controls.Add(Me.catCheckBox)
        Me.GroupBox1.Controls.Add(Me.itemCheckBox)
        Me.GroupBox1.Controls.Add(Me.ContCheckBox)
        Me.GroupBox1.Controls.Add(Me.curCheckBox)
        Me.GroupBox1.Controls.Add(Me.accCheckBox)
        Me.GroupBox1.Controls.Add(Me.Buttondoc)
        Me.GroupBox1.Controls.Add(Me.docAge)
        Me.GroupBox1.Controls.Add(Me.docCount)
        Me.GroupBox1.Controls.Add(Me.docUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.ButtonTrackgrp)
        Me.GroupBox1.Controls.Add(Me.grpAge)
        Me.GroupBox1.Controls.Add(Me.grpCount)
        Me.GroupBox1.Controls.Add(Me.grpUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.ButtonTrackCat)
        Me.GroupBox1.Controls.Add(Me.catAge)
        Me.GroupBox1.Controls.Add(Me.catCount)
        Me.GroupBox1.Controls.Add(Me.catUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.ButtonTax)
        Me.GroupBox1.Controls.Add(Me.ButtonItem)
        Me.GroupBox1.Controls.Add(Me.ButtonCur)
        Me.GroupBox1.Controls.Add(Me.ButtonCont)
        Me.GroupBox1.Controls.Add(Me.ButtonAcc)
        Me.GroupBox1.Controls.Add(Me.accUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.accCount)
        Me.GroupBox1.Controls.Add(Me.taxAge)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.accAge)
        Me.GroupBox1.Controls.Add(Me.taxCount)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.taxUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.itemAge)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.contUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.itemCount)
        Me.GroupBox1.Controls.Add(Me.contCount)
        Me.GroupBox1.Controls.Add(Me.itemUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.CurAge)
        Me.GroupBox1.Controls.Add(Me.contAge)
        Me.GroupBox1.Controls.Add(Me.CurUpdateCombo)
        Me.GroupBox1.Controls.Add(Me.curCount)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 85)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(496, 315)
        Me.GroupBox1.TabIndex = 27
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Xero Cached Records"
        '
        'Button68
        '
        Me.Button68.Image = CType(resources.GetObject("Button68.Image"), System.Drawing.Image)
        Me.Button68.Location = New System.Drawing.Point(464, 13)
        Me.Button68.Name = "Button68"
        Me.Button68.Size = New System.Drawing.Size(26, 26)
        Me.Button68.TabIndex = 70
        Me.Button68.Text = "..."
        Me.Button68.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(73, 256)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(134, 19)
        Me.Label2.TabIndex = 69
        Me.Label2.Text = "Product Refresch Mode:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'itemRefreshModeComboBox
        '
        Me.itemRefreshModeComboBox.FormattingEnabled = True
        Me.itemRefreshModeComboBox.Items.AddRange(New Object() {"refresh stock only edited since last refresh - Qty on hand not important ", "refresh whole stock list - with Qty on hand and show in search"})
        Me.itemRefreshModeComboBox.Location = New System.Drawing.Point(72, 276)
        Me.itemRefreshModeComboBox.Name = "itemRefreshModeComboBox"
        Me.itemRefreshModeComboBox.Size = New System.Drawing.Size(371, 21)
        Me.itemRefreshModeComboBox.TabIndex = 68
        '
        'Button3
        '
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Location = New System.Drawing.Point(4, 22)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(48, 20)
        Me.Button3.TabIndex = 67
        Me.Button3.Text = "All"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'docCheckBox
        '
        Me.docCheckBox.AutoSize = True
        Me.docCheckBox.Location = New System.Drawing.Point(36, 216)
        Me.docCheckBox.Name = "docCheckBox"
        Me.docCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.docCheckBox.TabIndex = 66
        Me.docCheckBox.UseVisualStyleBackColor = True
        '
        'grpCheckBox
        '
        Me.grpCheckBox.AutoSize = True
        Me.grpCheckBox.Location = New System.Drawing.Point(36, 189)
        Me.grpCheckBox.Name = "grpCheckBox"
        Me.grpCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.grpCheckBox.TabIndex = 64
        Me.grpCheckBox.UseVisualStyleBackColor = True
        '
        'taxCheckBox
        '
        Me.taxCheckBox.AutoSize = True
        Me.taxCheckBox.Location = New System.Drawing.Point(36, 137)
        Me.taxCheckBox.Name = "taxCheckBox"
        Me.taxCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.taxCheckBox.TabIndex = 63
        Me.taxCheckBox.UseVisualStyleBackColor = True
        '
        'catCheckBox
        '
        Me.catCheckBox.AutoSize = True
        Me.catCheckBox.Location = New System.Drawing.Point(36, 162)
        Me.catCheckBox.Name = "catCheckBox"
        Me.catCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.catCheckBox.TabIndex = 62
        Me.catCheckBox.UseVisualStyleBackColor = True
        '
        'itemCheckBox
        '
        Me.itemCheckBox.AutoSize = True
        Me.itemCheckBox.Location = New System.Drawing.Point(36, 243)
        Me.itemCheckBox.Name = "itemCheckBox"
        Me.itemCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.itemCheckBox.TabIndex = 61
        Me.itemCheckBox.UseVisualStyleBackColor = True
        '
        'ContCheckBox
        '
        Me.ContCheckBox.AutoSize = True
        Me.ContCheckBox.Location = New System.Drawing.Point(36, 84)
        Me.ContCheckBox.Name = "ContCheckBox"
        Me.ContCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ContCheckBox.TabIndex = 60
        Me.ContCheckBox.UseVisualStyleBackColor = True
        '
        'curCheckBox
        '
        Me.curCheckBox.AutoSize = True
        Me.curCheckBox.Location = New System.Drawing.Point(36, 109)
        Me.curCheckBox.Name = "curCheckBox"
        Me.curCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.curCheckBox.TabIndex = 59
        Me.curCheckBox.UseVisualStyleBackColor = True
        '
        'accCheckBox
        '
        Me.accCheckBox.AutoSize = True
        Me.accCheckBox.Location = New System.Drawing.Point(36, 57)
        Me.accCheckBox.Name = "accCheckBox"
        Me.accCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.accCheckBox.TabIndex = 58
        Me.accCheckBox.UseVisualStyleBackColor = True
        '
        'Buttondoc
        '
        Me.Buttondoc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Buttondoc.Location = New System.Drawing.Point(429, 212)
        Me.Buttondoc.Name = "Buttondoc"
        Me.Buttondoc.Size = New System.Drawing.Size(48, 20)
        Me.Buttondoc.TabIndex = 55
        Me.Buttondoc.Text = "Copy"
        Me.Buttondoc.UseVisualStyleBackColor = True
        '
        'docAge
        '
        Me.docAge.Location = New System.Drawing.Point(225, 216)
        Me.docAge.Name = "docAge"
        Me.docAge.Size = New System.Drawing.Size(81, 18)
        Me.docAge.TabIndex = 52
        Me.docAge.Text = "Company:"
        '
        'docCount
        '
        Me.docCount.Location = New System.Drawing.Point(58, 216)
        Me.docCount.Name = "docCount"
        Me.docCount.Size = New System.Drawing.Size(54, 13)
        Me.docCount.TabIndex = 54
        Me.docCount.Text = "15"
        Me.docCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'docUpdateCombo
        '
        Me.docUpdateCombo.FormattingEnabled = True
        Me.docUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.docUpdateCombo.Location = New System.Drawing.Point(312, 213)
        Me.docUpdateCombo.Name = "docUpdateCombo"
        Me.docUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.docUpdateCombo.TabIndex = 51
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(130, 216)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 17)
        Me.Label12.TabIndex = 53
        Me.Label12.Text = "Doc Theme"
        '
        'ButtonTrackgrp
        '
        Me.ButtonTrackgrp.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonTrackgrp.Location = New System.Drawing.Point(429, 186)
        Me.ButtonTrackgrp.Name = "ButtonTrackgrp"
        Me.ButtonTrackgrp.Size = New System.Drawing.Size(48, 20)
        Me.ButtonTrackgrp.TabIndex = 49
        Me.ButtonTrackgrp.Text = "Copy"
        Me.ButtonTrackgrp.UseVisualStyleBackColor = True
        '
        'grpAge
        '
        Me.grpAge.Location = New System.Drawing.Point(225, 190)
        Me.grpAge.Name = "grpAge"
        Me.grpAge.Size = New System.Drawing.Size(81, 18)
        Me.grpAge.TabIndex = 46
        Me.grpAge.Text = "Company:"
        '
        'grpCount
        '
        Me.grpCount.Location = New System.Drawing.Point(58, 190)
        Me.grpCount.Name = "grpCount"
        Me.grpCount.Size = New System.Drawing.Size(54, 13)
        Me.grpCount.TabIndex = 48
        Me.grpCount.Text = "15"
        Me.grpCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpUpdateCombo
        '
        Me.grpUpdateCombo.FormattingEnabled = True
        Me.grpUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.grpUpdateCombo.Location = New System.Drawing.Point(312, 187)
        Me.grpUpdateCombo.Name = "grpUpdateCombo"
        Me.grpUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.grpUpdateCombo.TabIndex = 45
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(130, 190)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(89, 17)
        Me.Label11.TabIndex = 47
        Me.Label11.Text = "Contact Group"
        '
        'ButtonTrackCat
        '
        Me.ButtonTrackCat.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonTrackCat.Location = New System.Drawing.Point(429, 160)
        Me.ButtonTrackCat.Name = "ButtonTrackCat"
        Me.ButtonTrackCat.Size = New System.Drawing.Size(48, 20)
        Me.ButtonTrackCat.TabIndex = 38
        Me.ButtonTrackCat.Text = "Copy"
        Me.ButtonTrackCat.UseVisualStyleBackColor = True
        '
        'catAge
        '
        Me.catAge.Location = New System.Drawing.Point(225, 164)
        Me.catAge.Name = "catAge"
        Me.catAge.Size = New System.Drawing.Size(81, 18)
        Me.catAge.TabIndex = 35
        Me.catAge.Text = "Company:"
        '
        'catCount
        '
        Me.catCount.Location = New System.Drawing.Point(58, 164)
        Me.catCount.Name = "catCount"
        Me.catCount.Size = New System.Drawing.Size(54, 13)
        Me.catCount.TabIndex = 37
        Me.catCount.Text = "15"
        Me.catCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'catUpdateCombo
        '
        Me.catUpdateCombo.FormattingEnabled = True
        Me.catUpdateCombo.Items.AddRange(New Object() {"10 secs", "30 secs", "1 min", "5 mins", "15 mins", "2 hrs", "1 day", "Never"})
        Me.catUpdateCombo.Location = New System.Drawing.Point(312, 161)
        Me.catUpdateCombo.Name = "catUpdateCombo"
        Me.catUpdateCombo.Size = New System.Drawing.Size(111, 21)
        Me.catUpdateCombo.TabIndex = 34
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(130, 164)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(89, 17)
        Me.Label9.TabIndex = 36
        Me.Label9.Text = "Tracking Cat"
        '
        'ButtonTax
        '
        Me.ButtonTax.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonTax.Location = New System.Drawing.Point(429, 133)
        Me.ButtonTax.Name = "ButtonTax"
        Me.ButtonTax.Size = New System.Drawing.Size(48, 20)
        Me.ButtonTax.TabIndex = 33
        Me.ButtonTax.Text = "Copy"
        Me.ButtonTax.UseVisualStyleBackColor = True
        '
        'ButtonItem
        '
        Me.ButtonItem.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonItem.Location = New System.Drawing.Point(429, 238)
        Me.ButtonItem.Name = "ButtonItem"
        Me.ButtonItem.Size = New System.Drawing.Size(48, 20)
        Me.ButtonItem.TabIndex = 32
        Me.ButtonItem.Text = "Copy"
        Me.ButtonItem.UseVisualStyleBackColor = True
        '
        'ButtonCur
        '
        Me.ButtonCur.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCur.Location = New System.Drawing.Point(429, 105)
        Me.ButtonCur.Name = "ButtonCur"
        Me.ButtonCur.Size = New System.Drawing.Size(48, 20)
        Me.ButtonCur.TabIndex = 31
        Me.ButtonCur.Text = "Copy"
        Me.ButtonCur.UseVisualStyleBackColor = True
        '
        'ButtonCont
        '
        Me.ButtonCont.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCont.Location = New System.Drawing.Point(429, 80)
        Me.ButtonCont.Name = "ButtonCont"
        Me.ButtonCont.Size = New System.Drawing.Size(48, 20)
        Me.ButtonCont.TabIndex = 30
        Me.ButtonCont.Text = "Copy"
        Me.ButtonCont.UseVisualStyleBackColor = True
        '
        'ButtonAcc
        '
        Me.ButtonAcc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonAcc.Location = New System.Drawing.Point(429, 53)
        Me.ButtonAcc.Name = "ButtonAcc"
        Me.ButtonAcc.Size = New System.Drawing.Size(48, 20)
        Me.ButtonAcc.TabIndex = 29
        Me.ButtonAcc.Text = "Copy"
        Me.ButtonAcc.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ComboBoxCompanies)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(11, 27)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(496, 54)
        Me.GroupBox2.TabIndex = 28
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Xero Company (Set in [Setup] window)"
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Location = New System.Drawing.Point(207, 419)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(113, 44)
        Me.Button1.TabIndex = 25
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(521, 24)
        Me.MenuStrip1.TabIndex = 29
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClearAllCachedDataToolStripMenuItem, Me.OpenCacheDirectoryToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'ClearAllCachedDataToolStripMenuItem
        '
        Me.ClearAllCachedDataToolStripMenuItem.Name = "ClearAllCachedDataToolStripMenuItem"
        Me.ClearAllCachedDataToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.ClearAllCachedDataToolStripMenuItem.Text = "Clear all Cached Data"
        '
        'OpenCacheDirectoryToolStripMenuItem
        '
        Me.OpenCacheDirectoryToolStripMenuItem.Name = "OpenCacheDirectoryToolStripMenuItem"
        Me.OpenCacheDirectoryToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.OpenCacheDirectoryToolStripMenuItem.Text = "Open Cache Directory"
        '
        'LabelAPICallLeft
        '
        Me.LabelAPICallLeft.Location = New System.Drawing.Point(346, 408)
        Me.LabelAPICallLeft.Name = "LabelAPICallLeft"
        Me.LabelAPICallLeft.Size = New System.Drawing.Size(161, 64)
        Me.LabelAPICallLeft.TabIndex = 70
        Me.LabelAPICallLeft.Text = "15"
        Me.LabelAPICallLeft.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 10000
        '
        'LabelAccountWarning
        '
        Me.LabelAccountWarning.ForeColor = System.Drawing.Color.Red
        Me.LabelAccountWarning.Location = New System.Drawing.Point(13, 474)
        Me.LabelAccountWarning.Name = "LabelAccountWarning"
        Me.LabelAccountWarning.Size = New System.Drawing.Size(496, 40)
        Me.LabelAccountWarning.TabIndex = 71
        Me.LabelAccountWarning.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmQboCacheSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(521, 511)
        Me.Controls.Add(Me.LabelAccountWarning)
        Me.Controls.Add(Me.LabelAPICallLeft)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.ButtonRefreshAll)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmQboCacheSettings"
        Me.Text = "frmQboCacheSettings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents ComboBoxCompanies As ComboBox
    Friend WithEvents accCount As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents accAge As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents accUpdateCombo As ComboBox
    Friend WithEvents contAge As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents contCount As Label
    Friend WithEvents contUpdateCombo As ComboBox
    Friend WithEvents CurAge As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents curCount As Label
    Friend WithEvents CurUpdateCombo As ComboBox
    Friend WithEvents itemAge As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents itemCount As Label
    Friend WithEvents itemUpdateCombo As ComboBox
    Friend WithEvents taxAge As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents taxCount As Label
    Friend WithEvents taxUpdateCombo As ComboBox
    Friend WithEvents ButtonRefreshAll As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents ButtonAcc As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents ButtonTax As Button
    Friend WithEvents ButtonItem As Button
    Friend WithEvents ButtonCur As Button
    Friend WithEvents ButtonCont As Button
    Friend WithEvents ButtonTrackCat As Button
    Friend WithEvents catAge As Label
    Friend WithEvents catCount As Label
    Friend WithEvents catUpdateCombo As ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents ButtonTrackgrp As Button
    Friend WithEvents grpAge As Label
    Friend WithEvents grpCount As Label
    Friend WithEvents grpUpdateCombo As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Buttondoc As Button
    Friend WithEvents docAge As Label
    Friend WithEvents docCount As Label
    Friend WithEvents docUpdateCombo As ComboBox
    Friend WithEvents Label12 As Label
    Friend WithEvents docCheckBox As CheckBox
    Friend WithEvents grpCheckBox As CheckBox
    Friend WithEvents taxCheckBox As CheckBox
    Friend WithEvents catCheckBox As CheckBox
    Friend WithEvents itemCheckBox As CheckBox
    Friend WithEvents ContCheckBox As CheckBox
    Friend WithEvents curCheckBox As CheckBox
    Friend WithEvents accCheckBox As CheckBox
    Friend WithEvents Button3 As Button
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents OptionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearAllCachedDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Label2 As Label
    Friend WithEvents itemRefreshModeComboBox As ComboBox
    Friend WithEvents OpenCacheDirectoryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LabelAPICallLeft As Label
    Friend WithEvents Button68 As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents LabelAccountWarning As Label
End Class
