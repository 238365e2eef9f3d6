Partial Class frmXeroSetupWindow
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmXeroSetupWindow))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabGeneral = New System.Windows.Forms.TabPage()
        Me.CompanyListView = New System.Windows.Forms.ListView()
        Me.CompCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CompName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Path = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBox29 = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.txtA14 = New System.Windows.Forms.Label()
        Me.txtA1 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Button30 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button70 = New System.Windows.Forms.Button()
        Me.txtRegistration = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button68 = New System.Windows.Forms.Button()
        Me.Button31 = New System.Windows.Forms.Button()
        Me.txtA6 = New System.Windows.Forms.TextBox()
        Me.txtA13 = New System.Windows.Forms.Label()
        Me.Button32 = New System.Windows.Forms.Button()
        Me.TabPro = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.InpProFeat = New System.Windows.Forms.TextBox()
        Me.TabSwitches = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxConformation = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxLineOptions = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Button71 = New System.Windows.Forms.Button()
        Me.CheckedListBoxHeaderOptions = New System.Windows.Forms.CheckedListBox()
        Me.TabDefaults = New System.Windows.Forms.TabPage()
        Me.GroupBox24 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxClearTrans = New System.Windows.Forms.CheckBox()
        Me.ComboContactSearch = New System.Windows.Forms.ComboBox()
        Me.ComboContactSearchTxt = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox21 = New System.Windows.Forms.GroupBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.ComboBoxContactUpdate = New System.Windows.Forms.ComboBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.GroupBox31 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBoxTaxType = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Button94 = New System.Windows.Forms.Button()
        Me.TabJournal = New System.Windows.Forms.TabPage()
        Me.GroupBox18 = New System.Windows.Forms.GroupBox()
        Me.CheckedListJournal = New System.Windows.Forms.CheckedListBox()
        Me.TabInCell = New System.Windows.Forms.TabPage()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabInCellOptions = New System.Windows.Forms.TabPage()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.Button86 = New System.Windows.Forms.Button()
        Me.TabInCellSwitches = New System.Windows.Forms.TabPage()
        Me.GroupBox22 = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxStockLookup = New System.Windows.Forms.CheckedListBox()
        Me.TabinCellStock = New System.Windows.Forms.TabPage()
        Me.Button87 = New System.Windows.Forms.Button()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.TabinCellAddressLookup = New System.Windows.Forms.TabPage()
        Me.GroupBox26 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.CheckedPostcodeOptions = New System.Windows.Forms.CheckedListBox()
        Me.Button88 = New System.Windows.Forms.Button()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.Button63 = New System.Windows.Forms.Button()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.txtA11 = New System.Windows.Forms.TextBox()
        Me.TabOrder = New System.Windows.Forms.TabPage()
        Me.GroupBox20 = New System.Windows.Forms.GroupBox()
        Me.Button62 = New System.Windows.Forms.Button()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.txtA67 = New System.Windows.Forms.TextBox()
        Me.GroupBox19 = New System.Windows.Forms.GroupBox()
        Me.Button83 = New System.Windows.Forms.Button()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Button39 = New System.Windows.Forms.Button()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.txtA66 = New System.Windows.Forms.TextBox()
        Me.TabPrinting = New System.Windows.Forms.TabPage()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtA19 = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txtA18 = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.txtA17 = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button76 = New System.Windows.Forms.Button()
        Me.CheckedPrintingOptions = New System.Windows.Forms.CheckedListBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.txtA39 = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.txtA40 = New System.Windows.Forms.TextBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.txtA38 = New System.Windows.Forms.TextBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.txtA41 = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.ComboPrinters = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabImport = New System.Windows.Forms.TabPage()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.txtA34 = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtA36 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtA35 = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtA33 = New System.Windows.Forms.ComboBox()
        Me.txtA32 = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.txtA37 = New System.Windows.Forms.CheckBox()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.txtA27 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.txtModeNoCombo = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.txtA30 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.txtA28 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtA29 = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.txtA31 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabMisc = New System.Windows.Forms.TabPage()
        Me.Button28 = New System.Windows.Forms.Button()
        Me.Button27 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.InpForceVersion = New System.Windows.Forms.TextBox()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button141 = New System.Windows.Forms.Button()
        Me.GroupBox27 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtA12 = New System.Windows.Forms.TextBox()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.txtA26 = New System.Windows.Forms.TextBox()
        Me.Button64 = New System.Windows.Forms.Button()
        Me.TabRegister = New System.Windows.Forms.TabPage()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.InpCheckAlarmOnOpen = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.InpCashAccount = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.InpRegisterPath = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TabMultiPost = New System.Windows.Forms.TabPage()
        Me.GroupBox23 = New System.Windows.Forms.GroupBox()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.txtA4 = New System.Windows.Forms.TextBox()
        Me.Button26 = New System.Windows.Forms.Button()
        Me.txtA5 = New System.Windows.Forms.TextBox()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TabJournalOLD = New System.Windows.Forms.TabPage()
        Me.GroupBox33 = New System.Windows.Forms.GroupBox()
        Me.CheckedListADJ = New System.Windows.Forms.CheckedListBox()
        Me.Button95 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtSmallHelp = New System.Windows.Forms.Label()
        Me.txtSmallHelp2 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExceptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServerSettingsLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LockDesignToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ResetTipsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuppressTipsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TagsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListTagsUsedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SdfsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateAllTagCommentsInWorkbookToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateAllTagsInExamplesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PushUpgradeToOtherUsersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckForUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1.SuspendLayout()
        Me.TabGeneral.SuspendLayout()
        Me.GroupBox29.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPro.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabSwitches.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.TabDefaults.SuspendLayout()
        Me.GroupBox24.SuspendLayout()
        Me.GroupBox21.SuspendLayout()
        Me.GroupBox31.SuspendLayout()
        Me.TabJournal.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.TabInCell.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabInCellOptions.SuspendLayout()
        Me.TabInCellSwitches.SuspendLayout()
        Me.GroupBox22.SuspendLayout()
        Me.TabinCellStock.SuspendLayout()
        Me.TabinCellAddressLookup.SuspendLayout()
        Me.GroupBox26.SuspendLayout()
        Me.TabOrder.SuspendLayout()
        Me.GroupBox20.SuspendLayout()
        Me.GroupBox19.SuspendLayout()
        Me.TabPrinting.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.TabImport.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.TabMisc.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox27.SuspendLayout()
        Me.TabRegister.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.TabMultiPost.SuspendLayout()
        Me.GroupBox23.SuspendLayout()
        Me.TabJournalOLD.SuspendLayout()
        Me.GroupBox33.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(247, 485)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(118, 26)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabGeneral)
        Me.TabControl1.Controls.Add(Me.TabPro)
        Me.TabControl1.Controls.Add(Me.TabSwitches)
        Me.TabControl1.Controls.Add(Me.TabDefaults)
        Me.TabControl1.Controls.Add(Me.TabJournal)
        Me.TabControl1.Controls.Add(Me.TabInCell)
        Me.TabControl1.Controls.Add(Me.TabOrder)
        Me.TabControl1.Controls.Add(Me.TabPrinting)
        Me.TabControl1.Controls.Add(Me.TabImport)
        Me.TabControl1.Controls.Add(Me.TabMisc)
        Me.TabControl1.Controls.Add(Me.TabRegister)
        Me.TabControl1.Controls.Add(Me.TabMultiPost)
        Me.TabControl1.Controls.Add(Me.TabJournalOLD)
        Me.TabControl1.Location = New System.Drawing.Point(4, 28)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(465, 451)
        Me.TabControl1.TabIndex = 1
        '
        'TabGeneral
        '
        Me.TabGeneral.Controls.Add(Me.CompanyListView)
        Me.TabGeneral.Controls.Add(Me.GroupBox29)
        Me.TabGeneral.Controls.Add(Me.GroupBox3)
        Me.TabGeneral.Controls.Add(Me.GroupBox1)
        Me.TabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.TabGeneral.Name = "TabGeneral"
        Me.TabGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGeneral.Size = New System.Drawing.Size(457, 425)
        Me.TabGeneral.TabIndex = 0
        Me.TabGeneral.Text = "General"
        Me.TabGeneral.UseVisualStyleBackColor = True
        '
        'CompanyListView
        '
        Me.CompanyListView.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CompanyListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CompCode, Me.CompName, Me.Path})
        Me.CompanyListView.FullRowSelect = True
        Me.CompanyListView.HideSelection = False
        Me.CompanyListView.Location = New System.Drawing.Point(12, 71)
        Me.CompanyListView.MultiSelect = False
        Me.CompanyListView.Name = "CompanyListView"
        Me.CompanyListView.Size = New System.Drawing.Size(430, 121)
        Me.CompanyListView.TabIndex = 28
        Me.CompanyListView.UseCompatibleStateImageBehavior = False
        Me.CompanyListView.View = System.Windows.Forms.View.Details
        '
        'CompCode
        '
        Me.CompCode.Text = "CompCode"
        Me.CompCode.Width = 81
        '
        'CompName
        '
        Me.CompName.Text = "Connected Company Name"
        Me.CompName.Width = 193
        '
        'Path
        '
        Me.Path.Text = "Tenant ID"
        Me.Path.Width = 278
        '
        'GroupBox29
        '
        Me.GroupBox29.Controls.Add(Me.Label17)
        Me.GroupBox29.Controls.Add(Me.Button3)
        Me.GroupBox29.Controls.Add(Me.Label43)
        Me.GroupBox29.Controls.Add(Me.txtA14)
        Me.GroupBox29.Controls.Add(Me.txtA1)
        Me.GroupBox29.Location = New System.Drawing.Point(6, 204)
        Me.GroupBox29.Name = "GroupBox29"
        Me.GroupBox29.Size = New System.Drawing.Size(445, 70)
        Me.GroupBox29.TabIndex = 10
        Me.GroupBox29.TabStop = False
        Me.GroupBox29.Text = "This Workbook Connected Company:"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(7, 44)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(439, 18)
        Me.Label17.TabIndex = 28
        Me.Label17.Text = "The Xero Company assigned to this sheet Import/Extract, unless overridden in shee" &
    "t"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(324, 15)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(112, 26)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "Change Company"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label43
        '
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(99, 14)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(234, 25)
        Me.Label43.TabIndex = 28
        Me.Label43.Text = "Not Connected to Xero"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtA14
        '
        Me.txtA14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtA14.Location = New System.Drawing.Point(17, 20)
        Me.txtA14.Name = "txtA14"
        Me.txtA14.Size = New System.Drawing.Size(57, 19)
        Me.txtA14.TabIndex = 12
        Me.txtA14.Text = "Electrics R Us"
        '
        'txtA1
        '
        Me.txtA1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtA1.Location = New System.Drawing.Point(80, 20)
        Me.txtA1.Name = "txtA1"
        Me.txtA1.Size = New System.Drawing.Size(234, 19)
        Me.txtA1.TabIndex = 5
        Me.txtA1.Text = "Electrics R Us"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Button30)
        Me.GroupBox3.Controls.Add(Me.Button7)
        Me.GroupBox3.Controls.Add(Me.Button70)
        Me.GroupBox3.Controls.Add(Me.txtRegistration)
        Me.GroupBox3.Controls.Add(Me.Button4)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 280)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(445, 139)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Registration and Software Information:"
        '
        'Button30
        '
        Me.Button30.Location = New System.Drawing.Point(358, 25)
        Me.Button30.Name = "Button30"
        Me.Button30.Size = New System.Drawing.Size(75, 23)
        Me.Button30.TabIndex = 25
        Me.Button30.Text = "Button30"
        Me.Button30.UseVisualStyleBackColor = True
        Me.Button30.Visible = False
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(233, 102)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(177, 30)
        Me.Button7.TabIndex = 26
        Me.Button7.Text = "View Your Account and Billing"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button70
        '
        Me.Button70.Image = CType(resources.GetObject("Button70.Image"), System.Drawing.Image)
        Me.Button70.Location = New System.Drawing.Point(419, 0)
        Me.Button70.Name = "Button70"
        Me.Button70.Size = New System.Drawing.Size(26, 26)
        Me.Button70.TabIndex = 25
        Me.Button70.Text = "..."
        Me.Button70.UseVisualStyleBackColor = True
        '
        'txtRegistration
        '
        Me.txtRegistration.Location = New System.Drawing.Point(4, 25)
        Me.txtRegistration.Name = "txtRegistration"
        Me.txtRegistration.Size = New System.Drawing.Size(441, 74)
        Me.txtRegistration.TabIndex = 7
        Me.txtRegistration.Text = "5 User Pro" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V6.7.0 working with Sage Line 50 V21" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.txtRegistration.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(38, 102)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(177, 30)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "Refresh Registration"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button68)
        Me.GroupBox1.Controls.Add(Me.Button31)
        Me.GroupBox1.Controls.Add(Me.txtA6)
        Me.GroupBox1.Controls.Add(Me.txtA13)
        Me.GroupBox1.Controls.Add(Me.Button32)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(445, 192)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Connected Xero Companies:"
        '
        'Button68
        '
        Me.Button68.Image = CType(resources.GetObject("Button68.Image"), System.Drawing.Image)
        Me.Button68.Location = New System.Drawing.Point(419, 0)
        Me.Button68.Name = "Button68"
        Me.Button68.Size = New System.Drawing.Size(26, 26)
        Me.Button68.TabIndex = 22
        Me.Button68.Text = "..."
        Me.Button68.UseVisualStyleBackColor = True
        '
        'Button31
        '
        Me.Button31.Image = CType(resources.GetObject("Button31.Image"), System.Drawing.Image)
        Me.Button31.Location = New System.Drawing.Point(214, 16)
        Me.Button31.Name = "Button31"
        Me.Button31.Size = New System.Drawing.Size(222, 43)
        Me.Button31.TabIndex = 26
        Me.Button31.UseVisualStyleBackColor = True
        '
        'txtA6
        '
        Me.txtA6.Location = New System.Drawing.Point(379, 4)
        Me.txtA6.Name = "txtA6"
        Me.txtA6.Size = New System.Drawing.Size(31, 20)
        Me.txtA6.TabIndex = 18
        Me.txtA6.Visible = False
        '
        'txtA13
        '
        Me.txtA13.Location = New System.Drawing.Point(287, 0)
        Me.txtA13.Name = "txtA13"
        Me.txtA13.Size = New System.Drawing.Size(98, 13)
        Me.txtA13.TabIndex = 11
        Me.txtA13.Text = "Electrics R Us"
        Me.txtA13.Visible = False
        '
        'Button32
        '
        Me.Button32.Image = CType(resources.GetObject("Button32.Image"), System.Drawing.Image)
        Me.Button32.Location = New System.Drawing.Point(6, 16)
        Me.Button32.Name = "Button32"
        Me.Button32.Size = New System.Drawing.Size(190, 43)
        Me.Button32.TabIndex = 27
        Me.Button32.UseVisualStyleBackColor = True
        '
        'TabPro
        '
        Me.TabPro.Controls.Add(Me.GroupBox2)
        Me.TabPro.Location = New System.Drawing.Point(4, 22)
        Me.TabPro.Name = "TabPro"
        Me.TabPro.Size = New System.Drawing.Size(457, 425)
        Me.TabPro.TabIndex = 13
        Me.TabPro.Text = "Pro"
        Me.TabPro.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button21)
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Controls.Add(Me.InpProFeat)
        Me.GroupBox2.Location = New System.Drawing.Point(4, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(447, 419)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Pro Version:"
        '
        'Button21
        '
        Me.Button21.Image = CType(resources.GetObject("Button21.Image"), System.Drawing.Image)
        Me.Button21.Location = New System.Drawing.Point(415, 16)
        Me.Button21.Name = "Button21"
        Me.Button21.Size = New System.Drawing.Size(26, 26)
        Me.Button21.TabIndex = 26
        Me.Button21.Text = "..."
        Me.Button21.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(356, 16)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(53, 26)
        Me.Button5.TabIndex = 25
        Me.Button5.Text = "Reset"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(13, 26)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(333, 16)
        Me.Label22.TabIndex = 24
        Me.Label22.Text = "Pro features used since WelneNex was started or last reset:"
        '
        'InpProFeat
        '
        Me.InpProFeat.Location = New System.Drawing.Point(15, 43)
        Me.InpProFeat.Multiline = True
        Me.InpProFeat.Name = "InpProFeat"
        Me.InpProFeat.ReadOnly = True
        Me.InpProFeat.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.InpProFeat.Size = New System.Drawing.Size(426, 370)
        Me.InpProFeat.TabIndex = 14
        '
        'TabSwitches
        '
        Me.TabSwitches.Controls.Add(Me.GroupBox7)
        Me.TabSwitches.Controls.Add(Me.GroupBox6)
        Me.TabSwitches.Controls.Add(Me.GroupBox5)
        Me.TabSwitches.Location = New System.Drawing.Point(4, 22)
        Me.TabSwitches.Name = "TabSwitches"
        Me.TabSwitches.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSwitches.Size = New System.Drawing.Size(457, 425)
        Me.TabSwitches.TabIndex = 1
        Me.TabSwitches.Text = "Switches"
        Me.TabSwitches.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.CheckedListBoxConformation)
        Me.GroupBox7.Location = New System.Drawing.Point(0, 274)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(448, 145)
        Me.GroupBox7.TabIndex = 11
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Summary"
        '
        'CheckedListBoxConformation
        '
        Me.CheckedListBoxConformation.CheckOnClick = True
        Me.CheckedListBoxConformation.FormattingEnabled = True
        Me.CheckedListBoxConformation.Location = New System.Drawing.Point(34, 19)
        Me.CheckedListBoxConformation.Name = "CheckedListBoxConformation"
        Me.CheckedListBoxConformation.Size = New System.Drawing.Size(384, 109)
        Me.CheckedListBoxConformation.TabIndex = 0
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.CheckedListBoxLineOptions)
        Me.GroupBox6.Location = New System.Drawing.Point(3, 98)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(448, 170)
        Me.GroupBox6.TabIndex = 11
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Line Options"
        '
        'CheckedListBoxLineOptions
        '
        Me.CheckedListBoxLineOptions.CheckOnClick = True
        Me.CheckedListBoxLineOptions.FormattingEnabled = True
        Me.CheckedListBoxLineOptions.Items.AddRange(New Object() {"Description : Read Stock description from spreadsheet", "Qty : Ignore 0 qty/hours Transactions and Zero value on NOMs", "Qty : Do NOT allow negative stock", "Allow zero sales price", "   with warning", "Allow zero cost price", "   with warning", "Discount as %", "Job Costing : Don't enforce Job codes in Job Code Cells"})
        Me.CheckedListBoxLineOptions.Location = New System.Drawing.Point(34, 19)
        Me.CheckedListBoxLineOptions.Name = "CheckedListBoxLineOptions"
        Me.CheckedListBoxLineOptions.Size = New System.Drawing.Size(384, 139)
        Me.CheckedListBoxLineOptions.TabIndex = 0
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Button71)
        Me.GroupBox5.Controls.Add(Me.CheckedListBoxHeaderOptions)
        Me.GroupBox5.Location = New System.Drawing.Point(3, 6)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(448, 86)
        Me.GroupBox5.TabIndex = 10
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Header Options"
        '
        'Button71
        '
        Me.Button71.Image = CType(resources.GetObject("Button71.Image"), System.Drawing.Image)
        Me.Button71.Location = New System.Drawing.Point(424, 0)
        Me.Button71.Name = "Button71"
        Me.Button71.Size = New System.Drawing.Size(26, 26)
        Me.Button71.TabIndex = 26
        Me.Button71.Text = "..."
        Me.Button71.UseVisualStyleBackColor = True
        '
        'CheckedListBoxHeaderOptions
        '
        Me.CheckedListBoxHeaderOptions.CheckOnClick = True
        Me.CheckedListBoxHeaderOptions.FormattingEnabled = True
        Me.CheckedListBoxHeaderOptions.Items.AddRange(New Object() {"Apply Credit Check", "Do NOT allow negative stock"})
        Me.CheckedListBoxHeaderOptions.Location = New System.Drawing.Point(34, 16)
        Me.CheckedListBoxHeaderOptions.Name = "CheckedListBoxHeaderOptions"
        Me.CheckedListBoxHeaderOptions.ScrollAlwaysVisible = True
        Me.CheckedListBoxHeaderOptions.Size = New System.Drawing.Size(384, 64)
        Me.CheckedListBoxHeaderOptions.TabIndex = 0
        '
        'TabDefaults
        '
        Me.TabDefaults.Controls.Add(Me.GroupBox24)
        Me.TabDefaults.Controls.Add(Me.GroupBox21)
        Me.TabDefaults.Controls.Add(Me.GroupBox31)
        Me.TabDefaults.Location = New System.Drawing.Point(4, 22)
        Me.TabDefaults.Name = "TabDefaults"
        Me.TabDefaults.Size = New System.Drawing.Size(457, 425)
        Me.TabDefaults.TabIndex = 8
        Me.TabDefaults.Text = "Defaults"
        Me.TabDefaults.UseVisualStyleBackColor = True
        '
        'GroupBox24
        '
        Me.GroupBox24.Controls.Add(Me.CheckBoxClearTrans)
        Me.GroupBox24.Controls.Add(Me.ComboContactSearch)
        Me.GroupBox24.Controls.Add(Me.ComboContactSearchTxt)
        Me.GroupBox24.Controls.Add(Me.Label1)
        Me.GroupBox24.Location = New System.Drawing.Point(6, 117)
        Me.GroupBox24.Name = "GroupBox24"
        Me.GroupBox24.Size = New System.Drawing.Size(421, 139)
        Me.GroupBox24.TabIndex = 43
        Me.GroupBox24.TabStop = False
        Me.GroupBox24.Text = "Contact Search"
        '
        'CheckBoxClearTrans
        '
        Me.CheckBoxClearTrans.AutoSize = True
        Me.CheckBoxClearTrans.Location = New System.Drawing.Point(114, 45)
        Me.CheckBoxClearTrans.Name = "CheckBoxClearTrans"
        Me.CheckBoxClearTrans.Size = New System.Drawing.Size(237, 17)
        Me.CheckBoxClearTrans.TabIndex = 44
        Me.CheckBoxClearTrans.Text = "and Clear transaction after Contact Selection"
        Me.CheckBoxClearTrans.UseVisualStyleBackColor = True
        '
        'ComboContactSearch
        '
        Me.ComboContactSearch.FormattingEnabled = True
        Me.ComboContactSearch.Items.AddRange(New Object() {"1-Search by Account Number and then by Name", "2-Search by Name match"})
        Me.ComboContactSearch.Location = New System.Drawing.Point(114, 17)
        Me.ComboContactSearch.Name = "ComboContactSearch"
        Me.ComboContactSearch.Size = New System.Drawing.Size(228, 21)
        Me.ComboContactSearch.TabIndex = 43
        '
        'ComboContactSearchTxt
        '
        Me.ComboContactSearchTxt.Location = New System.Drawing.Point(9, 72)
        Me.ComboContactSearchTxt.Name = "ComboContactSearchTxt"
        Me.ComboContactSearchTxt.Size = New System.Drawing.Size(406, 63)
        Me.ComboContactSearchTxt.TabIndex = 42
        Me.ComboContactSearchTxt.Text = "days"
        Me.ComboContactSearchTxt.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(11, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 18)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Contact Mode:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox21
        '
        Me.GroupBox21.Controls.Add(Me.Label38)
        Me.GroupBox21.Controls.Add(Me.Label34)
        Me.GroupBox21.Controls.Add(Me.ComboBoxContactUpdate)
        Me.GroupBox21.Controls.Add(Me.Label39)
        Me.GroupBox21.Location = New System.Drawing.Point(7, 262)
        Me.GroupBox21.Name = "GroupBox21"
        Me.GroupBox21.Size = New System.Drawing.Size(421, 160)
        Me.GroupBox21.TabIndex = 42
        Me.GroupBox21.TabStop = False
        Me.GroupBox21.Text = "Create/Update Contact"
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(5, 49)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(407, 108)
        Me.Label38.TabIndex = 48
        Me.Label38.Text = "Lines with zero value are ignored"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(66, 22)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(46, 18)
        Me.Label34.TabIndex = 47
        Me.Label34.Text = "Mode:"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBoxContactUpdate
        '
        Me.ComboBoxContactUpdate.FormattingEnabled = True
        Me.ComboBoxContactUpdate.Items.AddRange(New Object() {"Read Only", "Update", "Create/Update", "Create Only"})
        Me.ComboBoxContactUpdate.Location = New System.Drawing.Point(114, 19)
        Me.ComboBoxContactUpdate.Name = "ComboBoxContactUpdate"
        Me.ComboBoxContactUpdate.Size = New System.Drawing.Size(228, 21)
        Me.ComboBoxContactUpdate.TabIndex = 46
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(137, 80)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(76, 18)
        Me.Label39.TabIndex = 50
        Me.Label39.Text = "Match By:"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label39.Visible = False
        '
        'GroupBox31
        '
        Me.GroupBox31.Controls.Add(Me.Label2)
        Me.GroupBox31.Controls.Add(Me.ComboBoxTaxType)
        Me.GroupBox31.Controls.Add(Me.Label20)
        Me.GroupBox31.Controls.Add(Me.Button94)
        Me.GroupBox31.Location = New System.Drawing.Point(6, 3)
        Me.GroupBox31.Name = "GroupBox31"
        Me.GroupBox31.Size = New System.Drawing.Size(421, 108)
        Me.GroupBox31.TabIndex = 1
        Me.GroupBox31.TabStop = False
        Me.GroupBox31.Text = "Default Tax System"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(42, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 18)
        Me.Label2.TabIndex = 45
        Me.Label2.Text = "Tax Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBoxTaxType
        '
        Me.ComboBoxTaxType.FormattingEnabled = True
        Me.ComboBoxTaxType.Items.AddRange(New Object() {"NoTax", "Exclusive", "Inclusive"})
        Me.ComboBoxTaxType.Location = New System.Drawing.Point(114, 19)
        Me.ComboBoxTaxType.Name = "ComboBoxTaxType"
        Me.ComboBoxTaxType.Size = New System.Drawing.Size(228, 21)
        Me.ComboBoxTaxType.TabIndex = 44
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(6, 49)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(407, 47)
        Me.Label20.TabIndex = 43
        Me.Label20.Text = "Lines with zero value are ignored"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button94
        '
        Me.Button94.Image = CType(resources.GetObject("Button94.Image"), System.Drawing.Image)
        Me.Button94.Location = New System.Drawing.Point(396, 0)
        Me.Button94.Name = "Button94"
        Me.Button94.Size = New System.Drawing.Size(26, 26)
        Me.Button94.TabIndex = 30
        Me.Button94.Text = "..."
        Me.Button94.UseVisualStyleBackColor = True
        '
        'TabJournal
        '
        Me.TabJournal.Controls.Add(Me.GroupBox18)
        Me.TabJournal.Location = New System.Drawing.Point(4, 22)
        Me.TabJournal.Name = "TabJournal"
        Me.TabJournal.Size = New System.Drawing.Size(457, 425)
        Me.TabJournal.TabIndex = 14
        Me.TabJournal.Text = "Switches"
        Me.TabJournal.UseVisualStyleBackColor = True
        '
        'GroupBox18
        '
        Me.GroupBox18.Controls.Add(Me.CheckedListJournal)
        Me.GroupBox18.Location = New System.Drawing.Point(14, 13)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Size = New System.Drawing.Size(405, 131)
        Me.GroupBox18.TabIndex = 11
        Me.GroupBox18.TabStop = False
        Me.GroupBox18.Text = "Journal Options"
        '
        'CheckedListJournal
        '
        Me.CheckedListJournal.CheckOnClick = True
        Me.CheckedListJournal.FormattingEnabled = True
        Me.CheckedListJournal.Items.AddRange(New Object() {"Apply Credit Check", "Do NOT allow negative stock"})
        Me.CheckedListJournal.Location = New System.Drawing.Point(50, 21)
        Me.CheckedListJournal.Name = "CheckedListJournal"
        Me.CheckedListJournal.ScrollAlwaysVisible = True
        Me.CheckedListJournal.Size = New System.Drawing.Size(312, 94)
        Me.CheckedListJournal.TabIndex = 0
        '
        'TabInCell
        '
        Me.TabInCell.Controls.Add(Me.TabControl2)
        Me.TabInCell.Location = New System.Drawing.Point(4, 22)
        Me.TabInCell.Name = "TabInCell"
        Me.TabInCell.Size = New System.Drawing.Size(457, 425)
        Me.TabInCell.TabIndex = 5
        Me.TabInCell.Text = "In Cell Searching"
        Me.TabInCell.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabInCellOptions)
        Me.TabControl2.Controls.Add(Me.TabInCellSwitches)
        Me.TabControl2.Controls.Add(Me.TabinCellStock)
        Me.TabControl2.Controls.Add(Me.TabinCellAddressLookup)
        Me.TabControl2.Location = New System.Drawing.Point(3, 3)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(429, 422)
        Me.TabControl2.TabIndex = 13
        '
        'TabInCellOptions
        '
        Me.TabInCellOptions.Controls.Add(Me.Label115)
        Me.TabInCellOptions.Controls.Add(Me.Button86)
        Me.TabInCellOptions.Location = New System.Drawing.Point(4, 22)
        Me.TabInCellOptions.Name = "TabInCellOptions"
        Me.TabInCellOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabInCellOptions.Size = New System.Drawing.Size(421, 396)
        Me.TabInCellOptions.TabIndex = 1
        Me.TabInCellOptions.Text = "Options"
        Me.TabInCellOptions.UseVisualStyleBackColor = True
        '
        'Label115
        '
        Me.Label115.Location = New System.Drawing.Point(11, 364)
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(397, 30)
        Me.Label115.TabIndex = 36
        Me.Label115.Text = "These are cells are filled in with account information when the users selects an " &
    "account in the header of the transaction."
        Me.Label115.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button86
        '
        Me.Button86.Image = CType(resources.GetObject("Button86.Image"), System.Drawing.Image)
        Me.Button86.Location = New System.Drawing.Point(389, 6)
        Me.Button86.Name = "Button86"
        Me.Button86.Size = New System.Drawing.Size(26, 26)
        Me.Button86.TabIndex = 33
        Me.Button86.Text = "..."
        Me.Button86.UseVisualStyleBackColor = True
        '
        'TabInCellSwitches
        '
        Me.TabInCellSwitches.Controls.Add(Me.GroupBox22)
        Me.TabInCellSwitches.Location = New System.Drawing.Point(4, 22)
        Me.TabInCellSwitches.Name = "TabInCellSwitches"
        Me.TabInCellSwitches.Size = New System.Drawing.Size(421, 396)
        Me.TabInCellSwitches.TabIndex = 3
        Me.TabInCellSwitches.Text = "Switches"
        Me.TabInCellSwitches.UseVisualStyleBackColor = True
        '
        'GroupBox22
        '
        Me.GroupBox22.Controls.Add(Me.CheckedListBoxStockLookup)
        Me.GroupBox22.Location = New System.Drawing.Point(3, 159)
        Me.GroupBox22.Name = "GroupBox22"
        Me.GroupBox22.Size = New System.Drawing.Size(405, 211)
        Me.GroupBox22.TabIndex = 15
        Me.GroupBox22.TabStop = False
        Me.GroupBox22.Text = "After Selecting an Stock"
        '
        'CheckedListBoxStockLookup
        '
        Me.CheckedListBoxStockLookup.CheckOnClick = True
        Me.CheckedListBoxStockLookup.FormattingEnabled = True
        Me.CheckedListBoxStockLookup.Items.AddRange(New Object() {"Apply Credit Check", "Do NOT allow negative stock"})
        Me.CheckedListBoxStockLookup.Location = New System.Drawing.Point(50, 21)
        Me.CheckedListBoxStockLookup.Name = "CheckedListBoxStockLookup"
        Me.CheckedListBoxStockLookup.ScrollAlwaysVisible = True
        Me.CheckedListBoxStockLookup.Size = New System.Drawing.Size(312, 184)
        Me.CheckedListBoxStockLookup.TabIndex = 0
        '
        'TabinCellStock
        '
        Me.TabinCellStock.Controls.Add(Me.Button87)
        Me.TabinCellStock.Controls.Add(Me.Label74)
        Me.TabinCellStock.Location = New System.Drawing.Point(4, 22)
        Me.TabinCellStock.Name = "TabinCellStock"
        Me.TabinCellStock.Size = New System.Drawing.Size(421, 396)
        Me.TabinCellStock.TabIndex = 2
        Me.TabinCellStock.Text = "Stock Lookup"
        Me.TabinCellStock.UseVisualStyleBackColor = True
        '
        'Button87
        '
        Me.Button87.Image = CType(resources.GetObject("Button87.Image"), System.Drawing.Image)
        Me.Button87.Location = New System.Drawing.Point(382, 12)
        Me.Button87.Name = "Button87"
        Me.Button87.Size = New System.Drawing.Size(26, 26)
        Me.Button87.TabIndex = 34
        Me.Button87.Text = "..."
        Me.Button87.UseVisualStyleBackColor = True
        '
        'Label74
        '
        Me.Label74.Location = New System.Drawing.Point(7, 365)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(397, 30)
        Me.Label74.TabIndex = 9
        Me.Label74.Text = "These are COLUMN letters.  When a stock item is selected on a line, the adjacent c" &
    "ells will be be updated with stock information."
        Me.Label74.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TabinCellAddressLookup
        '
        Me.TabinCellAddressLookup.Controls.Add(Me.GroupBox26)
        Me.TabinCellAddressLookup.Location = New System.Drawing.Point(4, 22)
        Me.TabinCellAddressLookup.Name = "TabinCellAddressLookup"
        Me.TabinCellAddressLookup.Size = New System.Drawing.Size(421, 396)
        Me.TabinCellAddressLookup.TabIndex = 4
        Me.TabinCellAddressLookup.Text = "Address Lookup"
        Me.TabinCellAddressLookup.UseVisualStyleBackColor = True
        '
        'GroupBox26
        '
        Me.GroupBox26.Controls.Add(Me.Label19)
        Me.GroupBox26.Controls.Add(Me.Button16)
        Me.GroupBox26.Controls.Add(Me.CheckedPostcodeOptions)
        Me.GroupBox26.Controls.Add(Me.Button88)
        Me.GroupBox26.Controls.Add(Me.Label75)
        Me.GroupBox26.Controls.Add(Me.Button63)
        Me.GroupBox26.Controls.Add(Me.Label76)
        Me.GroupBox26.Controls.Add(Me.txtA11)
        Me.GroupBox26.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox26.Name = "GroupBox26"
        Me.GroupBox26.Size = New System.Drawing.Size(408, 353)
        Me.GroupBox26.TabIndex = 4
        Me.GroupBox26.TabStop = False
        Me.GroupBox26.Text = "Postcode Address Searching"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(33, 286)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(351, 43)
        Me.Label19.TabIndex = 38
        Me.Label19.Text = "Simply Postcode also provide a desktop app which provides address searching within" &
    " Sage Line 50/200.  Simply click on quote me button at top right of web site for" &
    " prices."
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button16
        '
        Me.Button16.Location = New System.Drawing.Point(87, 249)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(241, 21)
        Me.Button16.TabIndex = 37
        Me.Button16.Text = "More information about Simply Postcode"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'CheckedPostcodeOptions
        '
        Me.CheckedPostcodeOptions.CheckOnClick = True
        Me.CheckedPostcodeOptions.FormattingEnabled = True
        Me.CheckedPostcodeOptions.Items.AddRange(New Object() {"Apply Credit Check", "Do NOT allow negative stock"})
        Me.CheckedPostcodeOptions.Location = New System.Drawing.Point(54, 109)
        Me.CheckedPostcodeOptions.Name = "CheckedPostcodeOptions"
        Me.CheckedPostcodeOptions.ScrollAlwaysVisible = True
        Me.CheckedPostcodeOptions.Size = New System.Drawing.Size(312, 124)
        Me.CheckedPostcodeOptions.TabIndex = 36
        '
        'Button88
        '
        Me.Button88.Image = CType(resources.GetObject("Button88.Image"), System.Drawing.Image)
        Me.Button88.Location = New System.Drawing.Point(382, 0)
        Me.Button88.Name = "Button88"
        Me.Button88.Size = New System.Drawing.Size(26, 26)
        Me.Button88.TabIndex = 35
        Me.Button88.Text = "..."
        Me.Button88.UseVisualStyleBackColor = True
        '
        'Label75
        '
        Me.Label75.Location = New System.Drawing.Point(15, 17)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(351, 49)
        Me.Label75.TabIndex = 23
        Me.Label75.Text = "Simply open an account with SimplyPostcode.com. They will give you a key to pop i" &
    "n this ‘Data Key’ box, which will enable postcode address lookup."
        Me.Label75.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button63
        '
        Me.Button63.Location = New System.Drawing.Point(310, 69)
        Me.Button63.Name = "Button63"
        Me.Button63.Size = New System.Drawing.Size(92, 21)
        Me.Button63.TabIndex = 22
        Me.Button63.Text = "Open Account"
        Me.Button63.UseVisualStyleBackColor = True
        '
        'Label76
        '
        Me.Label76.Location = New System.Drawing.Point(6, 72)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(61, 18)
        Me.Label76.TabIndex = 11
        Me.Label76.Text = "Data key:"
        Me.Label76.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA11
        '
        Me.txtA11.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtA11.Location = New System.Drawing.Point(73, 69)
        Me.txtA11.Name = "txtA11"
        Me.txtA11.Size = New System.Drawing.Size(231, 20)
        Me.txtA11.TabIndex = 10
        '
        'TabOrder
        '
        Me.TabOrder.Controls.Add(Me.GroupBox20)
        Me.TabOrder.Controls.Add(Me.GroupBox19)
        Me.TabOrder.Location = New System.Drawing.Point(4, 22)
        Me.TabOrder.Name = "TabOrder"
        Me.TabOrder.Size = New System.Drawing.Size(457, 425)
        Me.TabOrder.TabIndex = 10
        Me.TabOrder.Text = "Cursor Path"
        Me.TabOrder.UseVisualStyleBackColor = True
        '
        'GroupBox20
        '
        Me.GroupBox20.Controls.Add(Me.Button62)
        Me.GroupBox20.Controls.Add(Me.Label55)
        Me.GroupBox20.Controls.Add(Me.Label57)
        Me.GroupBox20.Controls.Add(Me.txtA67)
        Me.GroupBox20.Location = New System.Drawing.Point(13, 186)
        Me.GroupBox20.Name = "GroupBox20"
        Me.GroupBox20.Size = New System.Drawing.Size(408, 202)
        Me.GroupBox20.TabIndex = 4
        Me.GroupBox20.TabStop = False
        Me.GroupBox20.Text = "Line Tab Order"
        '
        'Button62
        '
        Me.Button62.Location = New System.Drawing.Point(346, 75)
        Me.Button62.Name = "Button62"
        Me.Button62.Size = New System.Drawing.Size(56, 21)
        Me.Button62.TabIndex = 24
        Me.Button62.Text = "Record"
        Me.Button62.UseVisualStyleBackColor = True
        '
        'Label55
        '
        Me.Label55.Location = New System.Drawing.Point(6, 16)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(397, 50)
        Me.Label55.TabIndex = 23
        Me.Label55.Text = resources.GetString("Label55.Text")
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label57
        '
        Me.Label57.Location = New System.Drawing.Point(-4, 78)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(71, 18)
        Me.Label57.TabIndex = 11
        Me.Label57.Text = "Columns:"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA67
        '
        Me.txtA67.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtA67.Location = New System.Drawing.Point(73, 75)
        Me.txtA67.Name = "txtA67"
        Me.txtA67.Size = New System.Drawing.Size(267, 20)
        Me.txtA67.TabIndex = 10
        '
        'GroupBox19
        '
        Me.GroupBox19.Controls.Add(Me.Button83)
        Me.GroupBox19.Controls.Add(Me.Label56)
        Me.GroupBox19.Controls.Add(Me.Button39)
        Me.GroupBox19.Controls.Add(Me.Label61)
        Me.GroupBox19.Controls.Add(Me.txtA66)
        Me.GroupBox19.Location = New System.Drawing.Point(13, 15)
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.Size = New System.Drawing.Size(408, 155)
        Me.GroupBox19.TabIndex = 3
        Me.GroupBox19.TabStop = False
        Me.GroupBox19.Text = "Header Tab Order"
        '
        'Button83
        '
        Me.Button83.Image = CType(resources.GetObject("Button83.Image"), System.Drawing.Image)
        Me.Button83.Location = New System.Drawing.Point(382, 0)
        Me.Button83.Name = "Button83"
        Me.Button83.Size = New System.Drawing.Size(26, 26)
        Me.Button83.TabIndex = 32
        Me.Button83.Text = "..."
        Me.Button83.UseVisualStyleBackColor = True
        '
        'Label56
        '
        Me.Label56.Location = New System.Drawing.Point(5, 16)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(371, 29)
        Me.Label56.TabIndex = 23
        Me.Label56.Text = "This is a list of cells refs, comma delimited, which the cursor will follow in th" &
    "e header of the transaction.  Press [Record] and move cursor to set."
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button39
        '
        Me.Button39.Location = New System.Drawing.Point(346, 49)
        Me.Button39.Name = "Button39"
        Me.Button39.Size = New System.Drawing.Size(56, 21)
        Me.Button39.TabIndex = 22
        Me.Button39.Text = "Record"
        Me.Button39.UseVisualStyleBackColor = True
        '
        'Label61
        '
        Me.Label61.Location = New System.Drawing.Point(6, 52)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(61, 18)
        Me.Label61.TabIndex = 11
        Me.Label61.Text = "Cells:"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA66
        '
        Me.txtA66.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtA66.Location = New System.Drawing.Point(73, 49)
        Me.txtA66.Name = "txtA66"
        Me.txtA66.Size = New System.Drawing.Size(267, 20)
        Me.txtA66.TabIndex = 10
        '
        'TabPrinting
        '
        Me.TabPrinting.Controls.Add(Me.TabControl3)
        Me.TabPrinting.Location = New System.Drawing.Point(4, 22)
        Me.TabPrinting.Name = "TabPrinting"
        Me.TabPrinting.Size = New System.Drawing.Size(457, 425)
        Me.TabPrinting.TabIndex = 6
        Me.TabPrinting.Text = "Printing"
        Me.TabPrinting.UseVisualStyleBackColor = True
        '
        'TabControl3
        '
        Me.TabControl3.Controls.Add(Me.TabPage1)
        Me.TabControl3.Controls.Add(Me.TabPage2)
        Me.TabControl3.Location = New System.Drawing.Point(8, 5)
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        Me.TabControl3.Size = New System.Drawing.Size(415, 413)
        Me.TabControl3.TabIndex = 11
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.GroupBox14)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(407, 387)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Options and Defaults"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(87, 364)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(225, 20)
        Me.Label31.TabIndex = 56
        Me.Label31.Text = "Sage 50 V24 onwards required"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.Label40)
        Me.GroupBox14.Controls.Add(Me.txtA19)
        Me.GroupBox14.Controls.Add(Me.Label41)
        Me.GroupBox14.Controls.Add(Me.txtA18)
        Me.GroupBox14.Controls.Add(Me.Label42)
        Me.GroupBox14.Controls.Add(Me.txtA17)
        Me.GroupBox14.Location = New System.Drawing.Point(6, 146)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(393, 209)
        Me.GroupBox14.TabIndex = 1
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Send Mail"
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(15, 74)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(80, 18)
        Me.Label40.TabIndex = 15
        Me.Label40.Text = "Body:"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA19
        '
        Me.txtA19.Location = New System.Drawing.Point(93, 71)
        Me.txtA19.Multiline = True
        Me.txtA19.Name = "txtA19"
        Me.txtA19.Size = New System.Drawing.Size(287, 132)
        Me.txtA19.TabIndex = 14
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(15, 48)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(80, 18)
        Me.Label41.TabIndex = 13
        Me.Label41.Text = "Subject:"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA18
        '
        Me.txtA18.Location = New System.Drawing.Point(93, 45)
        Me.txtA18.Name = "txtA18"
        Me.txtA18.Size = New System.Drawing.Size(287, 20)
        Me.txtA18.TabIndex = 12
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(-6, 22)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(101, 18)
        Me.Label42.TabIndex = 11
        Me.Label42.Text = "Always CC to:"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA17
        '
        Me.txtA17.Location = New System.Drawing.Point(93, 19)
        Me.txtA17.Name = "txtA17"
        Me.txtA17.Size = New System.Drawing.Size(287, 20)
        Me.txtA17.TabIndex = 10
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Button76)
        Me.GroupBox4.Controls.Add(Me.CheckedPrintingOptions)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(393, 135)
        Me.GroupBox4.TabIndex = 10
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Print Options V21 onwards"
        '
        'Button76
        '
        Me.Button76.Image = CType(resources.GetObject("Button76.Image"), System.Drawing.Image)
        Me.Button76.Location = New System.Drawing.Point(367, 0)
        Me.Button76.Name = "Button76"
        Me.Button76.Size = New System.Drawing.Size(26, 26)
        Me.Button76.TabIndex = 30
        Me.Button76.Text = "..."
        Me.Button76.UseVisualStyleBackColor = True
        '
        'CheckedPrintingOptions
        '
        Me.CheckedPrintingOptions.CheckOnClick = True
        Me.CheckedPrintingOptions.FormattingEnabled = True
        Me.CheckedPrintingOptions.Items.AddRange(New Object() {"Apply Credit Check", "Do NOT allow negative stock"})
        Me.CheckedPrintingOptions.Location = New System.Drawing.Point(56, 24)
        Me.CheckedPrintingOptions.Name = "CheckedPrintingOptions"
        Me.CheckedPrintingOptions.ScrollAlwaysVisible = True
        Me.CheckedPrintingOptions.Size = New System.Drawing.Size(299, 94)
        Me.CheckedPrintingOptions.TabIndex = 1
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox10)
        Me.TabPage2.Controls.Add(Me.GroupBox9)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(407, 387)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "More"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.txtA39)
        Me.GroupBox10.Controls.Add(Me.Label37)
        Me.GroupBox10.Controls.Add(Me.txtA40)
        Me.GroupBox10.Controls.Add(Me.Button11)
        Me.GroupBox10.Controls.Add(Me.Label36)
        Me.GroupBox10.Controls.Add(Me.Button10)
        Me.GroupBox10.Controls.Add(Me.Label35)
        Me.GroupBox10.Controls.Add(Me.Button9)
        Me.GroupBox10.Controls.Add(Me.txtA38)
        Me.GroupBox10.Controls.Add(Me.Button8)
        Me.GroupBox10.Controls.Add(Me.txtA41)
        Me.GroupBox10.Controls.Add(Me.Label33)
        Me.GroupBox10.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(395, 151)
        Me.GroupBox10.TabIndex = 34
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Default Layouts"
        '
        'txtA39
        '
        Me.txtA39.Location = New System.Drawing.Point(87, 45)
        Me.txtA39.Name = "txtA39"
        Me.txtA39.Size = New System.Drawing.Size(265, 20)
        Me.txtA39.TabIndex = 21
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(14, 21)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(70, 18)
        Me.Label37.TabIndex = 25
        Me.Label37.Text = "Sales Quote:"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA40
        '
        Me.txtA40.Location = New System.Drawing.Point(87, 70)
        Me.txtA40.Name = "txtA40"
        Me.txtA40.Size = New System.Drawing.Size(265, 20)
        Me.txtA40.TabIndex = 22
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(355, 96)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(29, 21)
        Me.Button11.TabIndex = 31
        Me.Button11.Text = "..."
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(14, 48)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(70, 18)
        Me.Label36.TabIndex = 23
        Me.Label36.Text = "Sales Order:"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(355, 70)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(29, 21)
        Me.Button10.TabIndex = 30
        Me.Button10.Text = "..."
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(3, 73)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(81, 18)
        Me.Label35.TabIndex = 24
        Me.Label35.Text = "Sales Invoice:"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(355, 45)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(29, 21)
        Me.Button9.TabIndex = 29
        Me.Button9.Text = "..."
        Me.Button9.UseVisualStyleBackColor = True
        '
        'txtA38
        '
        Me.txtA38.Location = New System.Drawing.Point(87, 18)
        Me.txtA38.Name = "txtA38"
        Me.txtA38.Size = New System.Drawing.Size(265, 20)
        Me.txtA38.TabIndex = 20
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(355, 17)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(29, 21)
        Me.Button8.TabIndex = 28
        Me.Button8.Text = "..."
        Me.Button8.UseVisualStyleBackColor = True
        '
        'txtA41
        '
        Me.txtA41.Location = New System.Drawing.Point(87, 96)
        Me.txtA41.Name = "txtA41"
        Me.txtA41.Size = New System.Drawing.Size(265, 20)
        Me.txtA41.TabIndex = 26
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(-7, 99)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(91, 18)
        Me.Label33.TabIndex = 27
        Me.Label33.Text = "Purchase Order:"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.ComboPrinters)
        Me.GroupBox9.Controls.Add(Me.Label4)
        Me.GroupBox9.Location = New System.Drawing.Point(7, 163)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(394, 104)
        Me.GroupBox9.TabIndex = 33
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Printing"
        '
        'ComboPrinters
        '
        Me.ComboPrinters.FormattingEnabled = True
        Me.ComboPrinters.Location = New System.Drawing.Point(86, 29)
        Me.ComboPrinters.Name = "ComboPrinters"
        Me.ComboPrinters.Size = New System.Drawing.Size(265, 21)
        Me.ComboPrinters.TabIndex = 33
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(0, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 18)
        Me.Label4.TabIndex = 32
        Me.Label4.Text = "Default Printer:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TabImport
        '
        Me.TabImport.Controls.Add(Me.GroupBox13)
        Me.TabImport.Controls.Add(Me.GroupBox8)
        Me.TabImport.Controls.Add(Me.GroupBox12)
        Me.TabImport.Controls.Add(Me.GroupBox11)
        Me.TabImport.Location = New System.Drawing.Point(4, 22)
        Me.TabImport.Name = "TabImport"
        Me.TabImport.Size = New System.Drawing.Size(457, 425)
        Me.TabImport.TabIndex = 11
        Me.TabImport.Text = "Import File"
        Me.TabImport.UseVisualStyleBackColor = True
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.txtA34)
        Me.GroupBox13.Controls.Add(Me.Label18)
        Me.GroupBox13.Controls.Add(Me.txtA36)
        Me.GroupBox13.Controls.Add(Me.Label16)
        Me.GroupBox13.Controls.Add(Me.txtA35)
        Me.GroupBox13.Controls.Add(Me.Label15)
        Me.GroupBox13.Controls.Add(Me.txtA33)
        Me.GroupBox13.Controls.Add(Me.txtA32)
        Me.GroupBox13.Controls.Add(Me.Label14)
        Me.GroupBox13.Controls.Add(Me.Label13)
        Me.GroupBox13.Location = New System.Drawing.Point(6, 282)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(421, 140)
        Me.GroupBox13.TabIndex = 33
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "File specification"
        '
        'txtA34
        '
        Me.txtA34.AutoSize = True
        Me.txtA34.Location = New System.Drawing.Point(181, 19)
        Me.txtA34.Name = "txtA34"
        Me.txtA34.Size = New System.Drawing.Size(85, 17)
        Me.txtA34.TabIndex = 34
        Me.txtA34.Text = "Skip first line"
        Me.txtA34.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(25, 75)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(377, 29)
        Me.Label18.TabIndex = 31
        Me.Label18.Text = "If value entered below, then WelneNex will treat as fixed length text file impor" &
    "t.  Enter the length of each field.   Eg. 16,40,10,10 etc."
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtA36
        '
        Me.txtA36.Location = New System.Drawing.Point(127, 110)
        Me.txtA36.Name = "txtA36"
        Me.txtA36.Size = New System.Drawing.Size(263, 20)
        Me.txtA36.TabIndex = 39
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(5, 112)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(122, 18)
        Me.Label16.TabIndex = 38
        Me.Label16.Text = "Fixed Length Spec:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA35
        '
        Me.txtA35.FormattingEnabled = True
        Me.txtA35.Items.AddRange(New Object() {"""", "'", "None"})
        Me.txtA35.Location = New System.Drawing.Point(280, 47)
        Me.txtA35.Name = "txtA35"
        Me.txtA35.Size = New System.Drawing.Size(71, 21)
        Me.txtA35.TabIndex = 37
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(203, 50)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(77, 18)
        Me.Label15.TabIndex = 36
        Me.Label15.Text = "text quailifier:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA33
        '
        Me.txtA33.FormattingEnabled = True
        Me.txtA33.Items.AddRange(New Object() {"Cr", "Lf"})
        Me.txtA33.Location = New System.Drawing.Point(357, 83)
        Me.txtA33.Name = "txtA33"
        Me.txtA33.Size = New System.Drawing.Size(55, 21)
        Me.txtA33.TabIndex = 35
        Me.txtA33.Visible = False
        '
        'txtA32
        '
        Me.txtA32.FormattingEnabled = True
        Me.txtA32.Items.AddRange(New Object() {"Comma", "Semicolon", "|", "Tab"})
        Me.txtA32.Location = New System.Drawing.Point(127, 47)
        Me.txtA32.Name = "txtA32"
        Me.txtA32.Size = New System.Drawing.Size(71, 21)
        Me.txtA32.TabIndex = 34
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(277, 86)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(78, 18)
        Me.Label14.TabIndex = 33
        Me.Label14.Text = "end of line:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label14.Visible = False
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(30, 50)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(97, 18)
        Me.Label13.TabIndex = 31
        Me.Label13.Text = "file delimited with:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.txtA37)
        Me.GroupBox8.Controls.Add(Me.Button14)
        Me.GroupBox8.Controls.Add(Me.txtA27)
        Me.GroupBox8.Controls.Add(Me.Label12)
        Me.GroupBox8.Location = New System.Drawing.Point(6, 49)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(421, 63)
        Me.GroupBox8.TabIndex = 10
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Run before"
        '
        'txtA37
        '
        Me.txtA37.AutoSize = True
        Me.txtA37.Location = New System.Drawing.Point(180, 40)
        Me.txtA37.Name = "txtA37"
        Me.txtA37.Size = New System.Drawing.Size(109, 17)
        Me.txtA37.TabIndex = 33
        Me.txtA37.Text = "Run first time only"
        Me.txtA37.UseVisualStyleBackColor = True
        '
        'Button14
        '
        Me.Button14.Location = New System.Drawing.Point(366, 13)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(46, 22)
        Me.Button14.TabIndex = 32
        Me.Button14.Text = "Set"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'txtA27
        '
        Me.txtA27.Location = New System.Drawing.Point(103, 14)
        Me.txtA27.Name = "txtA27"
        Me.txtA27.Size = New System.Drawing.Size(263, 20)
        Me.txtA27.TabIndex = 30
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(-3, 17)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(108, 18)
        Me.Label12.TabIndex = 31
        Me.Label12.Text = "Run .BAT file:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.txtModeNoCombo)
        Me.GroupBox12.Controls.Add(Me.Label24)
        Me.GroupBox12.Controls.Add(Me.Button13)
        Me.GroupBox12.Controls.Add(Me.txtA30)
        Me.GroupBox12.Controls.Add(Me.Label9)
        Me.GroupBox12.Controls.Add(Me.Label11)
        Me.GroupBox12.Controls.Add(Me.Button12)
        Me.GroupBox12.Controls.Add(Me.txtA28)
        Me.GroupBox12.Controls.Add(Me.Label7)
        Me.GroupBox12.Controls.Add(Me.Label8)
        Me.GroupBox12.Controls.Add(Me.txtA29)
        Me.GroupBox12.Controls.Add(Me.Label32)
        Me.GroupBox12.Location = New System.Drawing.Point(6, 114)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(421, 162)
        Me.GroupBox12.TabIndex = 1
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Filename"
        '
        'txtModeNoCombo
        '
        Me.txtModeNoCombo.FormattingEnabled = True
        Me.txtModeNoCombo.Location = New System.Drawing.Point(105, 14)
        Me.txtModeNoCombo.Name = "txtModeNoCombo"
        Me.txtModeNoCombo.Size = New System.Drawing.Size(307, 21)
        Me.txtModeNoCombo.TabIndex = 35
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(292, 69)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(123, 18)
        Me.Label24.TabIndex = 32
        Me.Label24.Text = "'*.csv' or 'BEGIN*.csv'"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button13
        '
        Me.Button13.Location = New System.Drawing.Point(366, 123)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(46, 22)
        Me.Button13.TabIndex = 29
        Me.Button13.Text = "Set"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'txtA30
        '
        Me.txtA30.Location = New System.Drawing.Point(103, 124)
        Me.txtA30.Name = "txtA30"
        Me.txtA30.Size = New System.Drawing.Size(263, 20)
        Me.txtA30.TabIndex = 27
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(-3, 127)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(108, 18)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = "Move to directory:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(6, 92)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(409, 35)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "If the Tag THImportFullName is in the header of template, then WelneNex will move" &
    " this file to the following directory on successful import."
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(366, 42)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(46, 22)
        Me.Button12.TabIndex = 25
        Me.Button12.Text = "Set"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'txtA28
        '
        Me.txtA28.Location = New System.Drawing.Point(104, 43)
        Me.txtA28.Name = "txtA28"
        Me.txtA28.Size = New System.Drawing.Size(263, 20)
        Me.txtA28.TabIndex = 19
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(4, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(101, 18)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "From directory:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(3, 72)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(101, 18)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "with extension:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA29
        '
        Me.txtA29.Location = New System.Drawing.Point(104, 69)
        Me.txtA29.Name = "txtA29"
        Me.txtA29.Size = New System.Drawing.Size(185, 20)
        Me.txtA29.TabIndex = 21
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(6, 17)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(98, 18)
        Me.Label32.TabIndex = 34
        Me.Label32.Text = "Mode:"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Button17)
        Me.GroupBox11.Controls.Add(Me.Button15)
        Me.GroupBox11.Controls.Add(Me.txtA31)
        Me.GroupBox11.Controls.Add(Me.Label6)
        Me.GroupBox11.Location = New System.Drawing.Point(6, 3)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(421, 44)
        Me.GroupBox11.TabIndex = 0
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Import File into template"
        '
        'Button17
        '
        Me.Button17.Image = CType(resources.GetObject("Button17.Image"), System.Drawing.Image)
        Me.Button17.Location = New System.Drawing.Point(395, 3)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(26, 26)
        Me.Button17.TabIndex = 34
        Me.Button17.Text = "..."
        Me.Button17.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(180, 14)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(30, 21)
        Me.Button15.TabIndex = 30
        Me.Button15.Text = "..."
        Me.Button15.UseVisualStyleBackColor = True
        '
        'txtA31
        '
        Me.txtA31.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtA31.Location = New System.Drawing.Point(153, 15)
        Me.txtA31.Name = "txtA31"
        Me.txtA31.Size = New System.Drawing.Size(28, 20)
        Me.txtA31.TabIndex = 18
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(23, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(124, 18)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Import file into column:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TabMisc
        '
        Me.TabMisc.Controls.Add(Me.Button28)
        Me.TabMisc.Controls.Add(Me.Button27)
        Me.TabMisc.Controls.Add(Me.Button23)
        Me.TabMisc.Controls.Add(Me.GroupBox16)
        Me.TabMisc.Controls.Add(Me.Button20)
        Me.TabMisc.Controls.Add(Me.Button18)
        Me.TabMisc.Controls.Add(Me.Button6)
        Me.TabMisc.Controls.Add(Me.Button141)
        Me.TabMisc.Controls.Add(Me.GroupBox27)
        Me.TabMisc.Controls.Add(Me.Button64)
        Me.TabMisc.Location = New System.Drawing.Point(4, 22)
        Me.TabMisc.Name = "TabMisc"
        Me.TabMisc.Size = New System.Drawing.Size(457, 425)
        Me.TabMisc.TabIndex = 7
        Me.TabMisc.Text = "Misc"
        Me.TabMisc.UseVisualStyleBackColor = True
        '
        'Button28
        '
        Me.Button28.Location = New System.Drawing.Point(146, 136)
        Me.Button28.Name = "Button28"
        Me.Button28.Size = New System.Drawing.Size(157, 27)
        Me.Button28.TabIndex = 53
        Me.Button28.Text = "Show Folders"
        Me.Button28.UseVisualStyleBackColor = True
        '
        'Button27
        '
        Me.Button27.Location = New System.Drawing.Point(146, 103)
        Me.Button27.Name = "Button27"
        Me.Button27.Size = New System.Drawing.Size(157, 27)
        Me.Button27.TabIndex = 52
        Me.Button27.Text = "Delete License"
        Me.Button27.UseVisualStyleBackColor = True
        '
        'Button23
        '
        Me.Button23.Location = New System.Drawing.Point(146, 202)
        Me.Button23.Name = "Button23"
        Me.Button23.Size = New System.Drawing.Size(157, 27)
        Me.Button23.TabIndex = 51
        Me.Button23.Text = "Browse Transactions"
        Me.Button23.UseVisualStyleBackColor = True
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.Button22)
        Me.GroupBox16.Controls.Add(Me.Label25)
        Me.GroupBox16.Controls.Add(Me.InpForceVersion)
        Me.GroupBox16.Location = New System.Drawing.Point(98, 270)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(249, 83)
        Me.GroupBox16.TabIndex = 50
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "Force Sage Version"
        '
        'Button22
        '
        Me.Button22.Location = New System.Drawing.Point(163, 45)
        Me.Button22.Name = "Button22"
        Me.Button22.Size = New System.Drawing.Size(77, 27)
        Me.Button22.TabIndex = 51
        Me.Button22.Text = "Save"
        Me.Button22.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(30, 22)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(115, 18)
        Me.Label25.TabIndex = 15
        Me.Label25.Text = "Force Version:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpForceVersion
        '
        Me.InpForceVersion.Location = New System.Drawing.Point(151, 19)
        Me.InpForceVersion.Name = "InpForceVersion"
        Me.InpForceVersion.Size = New System.Drawing.Size(67, 20)
        Me.InpForceVersion.TabIndex = 14
        '
        'Button20
        '
        Me.Button20.Location = New System.Drawing.Point(261, 379)
        Me.Button20.Name = "Button20"
        Me.Button20.Size = New System.Drawing.Size(86, 27)
        Me.Button20.TabIndex = 49
        Me.Button20.Text = "View log"
        Me.Button20.UseVisualStyleBackColor = True
        '
        'Button18
        '
        Me.Button18.Location = New System.Drawing.Point(169, 379)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(86, 27)
        Me.Button18.TabIndex = 48
        Me.Button18.Text = "Logging OFF"
        Me.Button18.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(77, 379)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(86, 27)
        Me.Button6.TabIndex = 47
        Me.Button6.Text = "Logging ON"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button141
        '
        Me.Button141.Location = New System.Drawing.Point(146, 235)
        Me.Button141.Name = "Button141"
        Me.Button141.Size = New System.Drawing.Size(157, 27)
        Me.Button141.TabIndex = 44
        Me.Button141.Text = "Test Sage 50 Program"
        Me.Button141.UseVisualStyleBackColor = True
        '
        'GroupBox27
        '
        Me.GroupBox27.Controls.Add(Me.Label5)
        Me.GroupBox27.Controls.Add(Me.txtA12)
        Me.GroupBox27.Controls.Add(Me.Label77)
        Me.GroupBox27.Controls.Add(Me.txtA26)
        Me.GroupBox27.Location = New System.Drawing.Point(98, 14)
        Me.GroupBox27.Name = "GroupBox27"
        Me.GroupBox27.Size = New System.Drawing.Size(249, 83)
        Me.GroupBox27.TabIndex = 41
        Me.GroupBox27.TabStop = False
        Me.GroupBox27.Text = "Transaction Row defaults"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(30, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(115, 18)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Max number of rows:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA12
        '
        Me.txtA12.Location = New System.Drawing.Point(151, 44)
        Me.txtA12.Name = "txtA12"
        Me.txtA12.Size = New System.Drawing.Size(67, 20)
        Me.txtA12.TabIndex = 16
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(30, 21)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(115, 18)
        Me.Label77.TabIndex = 15
        Me.Label77.Text = "Data Starts at:"
        Me.Label77.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtA26
        '
        Me.txtA26.Location = New System.Drawing.Point(151, 18)
        Me.txtA26.Name = "txtA26"
        Me.txtA26.Size = New System.Drawing.Size(67, 20)
        Me.txtA26.TabIndex = 14
        '
        'Button64
        '
        Me.Button64.Location = New System.Drawing.Point(146, 169)
        Me.Button64.Name = "Button64"
        Me.Button64.Size = New System.Drawing.Size(157, 27)
        Me.Button64.TabIndex = 0
        Me.Button64.Text = "Show Settings Sheet"
        Me.Button64.UseVisualStyleBackColor = True
        '
        'TabRegister
        '
        Me.TabRegister.Controls.Add(Me.GroupBox15)
        Me.TabRegister.Controls.Add(Me.GroupBox17)
        Me.TabRegister.Location = New System.Drawing.Point(4, 22)
        Me.TabRegister.Name = "TabRegister"
        Me.TabRegister.Size = New System.Drawing.Size(457, 425)
        Me.TabRegister.TabIndex = 12
        Me.TabRegister.Text = "Register"
        Me.TabRegister.UseVisualStyleBackColor = True
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.InpCheckAlarmOnOpen)
        Me.GroupBox15.Controls.Add(Me.Label21)
        Me.GroupBox15.Controls.Add(Me.InpCashAccount)
        Me.GroupBox15.Controls.Add(Me.Label23)
        Me.GroupBox15.Location = New System.Drawing.Point(7, 155)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(421, 173)
        Me.GroupBox15.TabIndex = 4
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Defaults"
        '
        'InpCheckAlarmOnOpen
        '
        Me.InpCheckAlarmOnOpen.AutoSize = True
        Me.InpCheckAlarmOnOpen.Location = New System.Drawing.Point(146, 81)
        Me.InpCheckAlarmOnOpen.Name = "InpCheckAlarmOnOpen"
        Me.InpCheckAlarmOnOpen.Size = New System.Drawing.Size(132, 17)
        Me.InpCheckAlarmOnOpen.TabIndex = 27
        Me.InpCheckAlarmOnOpen.Text = "Check Alarm On Open"
        Me.InpCheckAlarmOnOpen.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(21, 43)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(378, 35)
        Me.Label21.TabIndex = 26
        Me.Label21.Text = "When a transaction is posted to Cash Account it is stored in the register with Pos" &
    "tcode as the Account Ref"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'InpCashAccount
        '
        Me.InpCashAccount.Location = New System.Drawing.Point(103, 20)
        Me.InpCashAccount.Name = "InpCashAccount"
        Me.InpCashAccount.Size = New System.Drawing.Size(260, 20)
        Me.InpCashAccount.TabIndex = 19
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(4, 23)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(101, 18)
        Me.Label23.TabIndex = 20
        Me.Label23.Text = "Cash Account:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.Label27)
        Me.GroupBox17.Controls.Add(Me.Button19)
        Me.GroupBox17.Controls.Add(Me.InpRegisterPath)
        Me.GroupBox17.Controls.Add(Me.Label28)
        Me.GroupBox17.Location = New System.Drawing.Point(4, 3)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(421, 115)
        Me.GroupBox17.TabIndex = 3
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Location"
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(24, 69)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(378, 35)
        Me.Label27.TabIndex = 26
        Me.Label27.Text = "Setting the PATH will store WelneNex Templates where THRegStore=YES, and enable " &
    "the [Find] button"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button19
        '
        Me.Button19.Location = New System.Drawing.Point(366, 19)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(46, 22)
        Me.Button19.TabIndex = 25
        Me.Button19.Text = "Set"
        Me.Button19.UseVisualStyleBackColor = True
        '
        'InpRegisterPath
        '
        Me.InpRegisterPath.Location = New System.Drawing.Point(103, 20)
        Me.InpRegisterPath.Name = "InpRegisterPath"
        Me.InpRegisterPath.Size = New System.Drawing.Size(263, 20)
        Me.InpRegisterPath.TabIndex = 19
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(4, 23)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(101, 18)
        Me.Label28.TabIndex = 20
        Me.Label28.Text = "Directory:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TabMultiPost
        '
        Me.TabMultiPost.Controls.Add(Me.GroupBox23)
        Me.TabMultiPost.Location = New System.Drawing.Point(4, 22)
        Me.TabMultiPost.Name = "TabMultiPost"
        Me.TabMultiPost.Padding = New System.Windows.Forms.Padding(3)
        Me.TabMultiPost.Size = New System.Drawing.Size(457, 425)
        Me.TabMultiPost.TabIndex = 15
        Me.TabMultiPost.Text = "Multi Post"
        Me.TabMultiPost.UseVisualStyleBackColor = True
        '
        'GroupBox23
        '
        Me.GroupBox23.Controls.Add(Me.Button24)
        Me.GroupBox23.Controls.Add(Me.txtA4)
        Me.GroupBox23.Controls.Add(Me.Button26)
        Me.GroupBox23.Controls.Add(Me.txtA5)
        Me.GroupBox23.Controls.Add(Me.Button25)
        Me.GroupBox23.Controls.Add(Me.Label29)
        Me.GroupBox23.Controls.Add(Me.Label30)
        Me.GroupBox23.Controls.Add(Me.Label26)
        Me.GroupBox23.Controls.Add(Me.Label10)
        Me.GroupBox23.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox23.Name = "GroupBox23"
        Me.GroupBox23.Size = New System.Drawing.Size(421, 413)
        Me.GroupBox23.TabIndex = 4
        Me.GroupBox23.TabStop = False
        Me.GroupBox23.Text = "Overide Company Codes PRO"
        '
        'Button24
        '
        Me.Button24.Location = New System.Drawing.Point(353, 113)
        Me.Button24.Name = "Button24"
        Me.Button24.Size = New System.Drawing.Size(60, 22)
        Me.Button24.TabIndex = 32
        Me.Button24.Text = "Validate"
        Me.Button24.UseVisualStyleBackColor = True
        '
        'txtA4
        '
        Me.txtA4.Location = New System.Drawing.Point(6, 135)
        Me.txtA4.Multiline = True
        Me.txtA4.Name = "txtA4"
        Me.txtA4.Size = New System.Drawing.Size(408, 250)
        Me.txtA4.TabIndex = 19
        '
        'Button26
        '
        Me.Button26.Location = New System.Drawing.Point(243, 113)
        Me.Button26.Name = "Button26"
        Me.Button26.Size = New System.Drawing.Size(104, 22)
        Me.Button26.TabIndex = 25
        Me.Button26.Text = "Get Company List"
        Me.Button26.UseVisualStyleBackColor = True
        '
        'txtA5
        '
        Me.txtA5.Location = New System.Drawing.Point(5, 69)
        Me.txtA5.Multiline = True
        Me.txtA5.Name = "txtA5"
        Me.txtA5.Size = New System.Drawing.Size(408, 42)
        Me.txtA5.TabIndex = 19
        '
        'Button25
        '
        Me.Button25.Image = CType(resources.GetObject("Button25.Image"), System.Drawing.Image)
        Me.Button25.Location = New System.Drawing.Point(395, 0)
        Me.Button25.Name = "Button25"
        Me.Button25.Size = New System.Drawing.Size(26, 26)
        Me.Button25.TabIndex = 31
        Me.Button25.Text = "..."
        Me.Button25.UseVisualStyleBackColor = True
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(5, 119)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(190, 18)
        Me.Label29.TabIndex = 20
        Me.Label29.Text = "Company Codes List:"
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(6, 56)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(155, 18)
        Me.Label30.TabIndex = 32
        Me.Label30.Text = "Companies to Update List:"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(62, 388)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(299, 19)
        Me.Label26.TabIndex = 26
        Me.Label26.Text = "Please press [Help] button for detailed explanation"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(5, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(392, 42)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "This page allows you to override the company codes WelneNex uses and update mult" &
    "iple companies with the same information when posting Customer, Stock, Nominal e" &
    "tc."
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TabJournalOLD
        '
        Me.TabJournalOLD.Controls.Add(Me.GroupBox33)
        Me.TabJournalOLD.Location = New System.Drawing.Point(4, 22)
        Me.TabJournalOLD.Name = "TabJournalOLD"
        Me.TabJournalOLD.Size = New System.Drawing.Size(457, 425)
        Me.TabJournalOLD.TabIndex = 9
        Me.TabJournalOLD.Text = "Switches"
        Me.TabJournalOLD.UseVisualStyleBackColor = True
        '
        'GroupBox33
        '
        Me.GroupBox33.Controls.Add(Me.CheckedListADJ)
        Me.GroupBox33.Controls.Add(Me.Button95)
        Me.GroupBox33.Location = New System.Drawing.Point(8, 23)
        Me.GroupBox33.Name = "GroupBox33"
        Me.GroupBox33.Size = New System.Drawing.Size(421, 248)
        Me.GroupBox33.TabIndex = 2
        Me.GroupBox33.TabStop = False
        Me.GroupBox33.Text = "Options"
        '
        'CheckedListADJ
        '
        Me.CheckedListADJ.CheckOnClick = True
        Me.CheckedListADJ.FormattingEnabled = True
        Me.CheckedListADJ.Items.AddRange(New Object() {"Apply Credit Check", "Do NOT allow negative stock"})
        Me.CheckedListADJ.Location = New System.Drawing.Point(62, 40)
        Me.CheckedListADJ.Name = "CheckedListADJ"
        Me.CheckedListADJ.ScrollAlwaysVisible = True
        Me.CheckedListADJ.Size = New System.Drawing.Size(312, 124)
        Me.CheckedListADJ.TabIndex = 43
        '
        'Button95
        '
        Me.Button95.Image = CType(resources.GetObject("Button95.Image"), System.Drawing.Image)
        Me.Button95.Location = New System.Drawing.Point(395, -1)
        Me.Button95.Name = "Button95"
        Me.Button95.Size = New System.Drawing.Size(26, 26)
        Me.Button95.TabIndex = 30
        Me.Button95.Text = "..."
        Me.Button95.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(110, 485)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(118, 26)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'txtSmallHelp
        '
        Me.txtSmallHelp.Location = New System.Drawing.Point(16, 514)
        Me.txtSmallHelp.Name = "txtSmallHelp"
        Me.txtSmallHelp.Size = New System.Drawing.Size(443, 128)
        Me.txtSmallHelp.TabIndex = 8
        Me.txtSmallHelp.Text = "5 User Pro" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V6.7.0 working with Sage Line 50 V21" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.txtSmallHelp.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtSmallHelp2
        '
        Me.txtSmallHelp2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSmallHelp2.Location = New System.Drawing.Point(34, 556)
        Me.txtSmallHelp2.Name = "txtSmallHelp2"
        Me.txtSmallHelp2.Size = New System.Drawing.Size(403, 14)
        Me.txtSmallHelp2.TabIndex = 9
        Me.txtSmallHelp2.Text = "XXXX"
        Me.txtSmallHelp2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.TagsToolStripMenuItem, Me.PushUpgradeToOtherUsersToolStripMenuItem, Me.CheckForUpdatesToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(473, 24)
        Me.MenuStrip1.TabIndex = 10
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExceptionsToolStripMenuItem, Me.ServerSettingsLogToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ViewToolStripMenuItem.Text = "&View"
        '
        'ExceptionsToolStripMenuItem
        '
        Me.ExceptionsToolStripMenuItem.Name = "ExceptionsToolStripMenuItem"
        Me.ExceptionsToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.ExceptionsToolStripMenuItem.Text = "&Exceptions"
        '
        'ServerSettingsLogToolStripMenuItem
        '
        Me.ServerSettingsLogToolStripMenuItem.Name = "ServerSettingsLogToolStripMenuItem"
        Me.ServerSettingsLogToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.ServerSettingsLogToolStripMenuItem.Text = "serverSettings Log"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LockDesignToolStripMenuItem, Me.ToolStripSeparator1, Me.ResetTipsToolStripMenuItem, Me.SuppressTipsToolStripMenuItem, Me.ToolStripSeparator2, Me.ToolStripMenuItem2})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'LockDesignToolStripMenuItem
        '
        Me.LockDesignToolStripMenuItem.Name = "LockDesignToolStripMenuItem"
        Me.LockDesignToolStripMenuItem.Size = New System.Drawing.Size(246, 22)
        Me.LockDesignToolStripMenuItem.Text = "&Lock Design"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(243, 6)
        '
        'ResetTipsToolStripMenuItem
        '
        Me.ResetTipsToolStripMenuItem.Name = "ResetTipsToolStripMenuItem"
        Me.ResetTipsToolStripMenuItem.Size = New System.Drawing.Size(246, 22)
        Me.ResetTipsToolStripMenuItem.Text = "Tips - Show All"
        '
        'SuppressTipsToolStripMenuItem
        '
        Me.SuppressTipsToolStripMenuItem.Name = "SuppressTipsToolStripMenuItem"
        Me.SuppressTipsToolStripMenuItem.Size = New System.Drawing.Size(246, 22)
        Me.SuppressTipsToolStripMenuItem.Text = "Tips - Hide All"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(243, 6)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(246, 22)
        Me.ToolStripMenuItem2.Text = "Delete Local License Assignment"
        '
        'TagsToolStripMenuItem
        '
        Me.TagsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListTagsUsedToolStripMenuItem, Me.SdfsToolStripMenuItem, Me.UpdateAllTagCommentsInWorkbookToolStripMenuItem, Me.UpdateAllTagsInExamplesToolStripMenuItem})
        Me.TagsToolStripMenuItem.Name = "TagsToolStripMenuItem"
        Me.TagsToolStripMenuItem.Size = New System.Drawing.Size(42, 20)
        Me.TagsToolStripMenuItem.Text = "&Tags"
        '
        'ListTagsUsedToolStripMenuItem
        '
        Me.ListTagsUsedToolStripMenuItem.Name = "ListTagsUsedToolStripMenuItem"
        Me.ListTagsUsedToolStripMenuItem.Size = New System.Drawing.Size(281, 22)
        Me.ListTagsUsedToolStripMenuItem.Text = "List Tags Used"
        '
        'SdfsToolStripMenuItem
        '
        Me.SdfsToolStripMenuItem.Name = "SdfsToolStripMenuItem"
        Me.SdfsToolStripMenuItem.Size = New System.Drawing.Size(281, 22)
        Me.SdfsToolStripMenuItem.Text = "Update All Tag Comments in sheet"
        '
        'UpdateAllTagCommentsInWorkbookToolStripMenuItem
        '
        Me.UpdateAllTagCommentsInWorkbookToolStripMenuItem.Name = "UpdateAllTagCommentsInWorkbookToolStripMenuItem"
        Me.UpdateAllTagCommentsInWorkbookToolStripMenuItem.Size = New System.Drawing.Size(281, 22)
        Me.UpdateAllTagCommentsInWorkbookToolStripMenuItem.Text = "Update All Tag Comments in workbook"
        '
        'UpdateAllTagsInExamplesToolStripMenuItem
        '
        Me.UpdateAllTagsInExamplesToolStripMenuItem.Name = "UpdateAllTagsInExamplesToolStripMenuItem"
        Me.UpdateAllTagsInExamplesToolStripMenuItem.Size = New System.Drawing.Size(281, 22)
        Me.UpdateAllTagsInExamplesToolStripMenuItem.Text = "Update All Tags In Examples"
        '
        'PushUpgradeToOtherUsersToolStripMenuItem
        '
        Me.PushUpgradeToOtherUsersToolStripMenuItem.Name = "PushUpgradeToOtherUsersToolStripMenuItem"
        Me.PushUpgradeToOtherUsersToolStripMenuItem.Size = New System.Drawing.Size(170, 20)
        Me.PushUpgradeToOtherUsersToolStripMenuItem.Text = "Push upgrade to Other Users"
        '
        'CheckForUpdatesToolStripMenuItem
        '
        Me.CheckForUpdatesToolStripMenuItem.Name = "CheckForUpdatesToolStripMenuItem"
        Me.CheckForUpdatesToolStripMenuItem.Size = New System.Drawing.Size(116, 20)
        Me.CheckForUpdatesToolStripMenuItem.Text = "Check for Updates"
        '
        'frmXeroSetupWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(473, 579)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtSmallHelp2)
        Me.Controls.Add(Me.txtSmallHelp)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmXeroSetupWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = " "
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.TabGeneral.ResumeLayout(False)
        Me.GroupBox29.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPro.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabSwitches.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.TabDefaults.ResumeLayout(False)
        Me.GroupBox24.ResumeLayout(False)
        Me.GroupBox24.PerformLayout()
        Me.GroupBox21.ResumeLayout(False)
        Me.GroupBox31.ResumeLayout(False)
        Me.TabJournal.ResumeLayout(False)
        Me.GroupBox18.ResumeLayout(False)
        Me.TabInCell.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabInCellOptions.ResumeLayout(False)
        Me.TabInCellSwitches.ResumeLayout(False)
        Me.GroupBox22.ResumeLayout(False)
        Me.TabinCellStock.ResumeLayout(False)
        Me.TabinCellAddressLookup.ResumeLayout(False)
        Me.GroupBox26.ResumeLayout(False)
        Me.GroupBox26.PerformLayout()
        Me.TabOrder.ResumeLayout(False)
        Me.GroupBox20.ResumeLayout(False)
        Me.GroupBox20.PerformLayout()
        Me.GroupBox19.ResumeLayout(False)
        Me.GroupBox19.PerformLayout()
        Me.TabPrinting.ResumeLayout(False)
        Me.TabControl3.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox14.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.TabImport.ResumeLayout(False)
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.TabMisc.ResumeLayout(False)
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.GroupBox27.ResumeLayout(False)
        Me.GroupBox27.PerformLayout()
        Me.TabRegister.ResumeLayout(False)
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.TabMultiPost.ResumeLayout(False)
        Me.GroupBox23.ResumeLayout(False)
        Me.GroupBox23.PerformLayout()
        Me.TabJournalOLD.ResumeLayout(False)
        Me.GroupBox33.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
