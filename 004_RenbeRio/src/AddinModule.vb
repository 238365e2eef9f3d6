Imports AddinExpress.MSO
Imports System.Runtime.InteropServices

''' <summary>
''' Entry point Excel loads as a COM add-in; changing the GUID or ProgId registers it as a different
''' component. Every toolbar and ribbon click is funnelled into one Button routine. Most of these
''' routines share one pattern: inhibit events, hide windows, pass InialiseEverything, load the
''' template structure for their action, do the work, then call doneJob and re-enable events in
''' Finally. The Excel event handlers drive the cursor guidance, lookups and double-click sorting,
''' but only while IsWELNENEXsheet is set.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("F20187BC-2561-469D-82B2-8FF47BB0EC9D"), System.Runtime.InteropServices.ProgId("RenbeRio.AddinModule")> _
Public Class AddinModule
    Inherits ADXAddinModule
    Private Const ShowEvents As Boolean = False
    ''' <summary>
    ''' Shared debounce stamp for DoDoubleClick and DoLookup. Each exits when less than 0.1 seconds
    ''' have passed since the other last serviced an event, then resets it. It starts at the default
    ''' Date, so the first event always gets through.
    ''' </summary>
    Private LookupLastTimeDone As Date
    Dim InhibitEventsWhileProcessing As Boolean = False
    ''' <summary>
    ''' Set by WorkbookOpen and WorkbookActivate from whether the workbook has a settings sheet. It
    ''' gates lookups, autocomplete switching and cursor guidance for the whole workbook, not for
    ''' individual sheets.
    ''' </summary>
    Public IsWELNENEXsheet As Boolean = False

    ''' <summary>
    ''' Address of the header cell last used for a sort. A second double-click on the same cell
    ''' sorts descending and clears it, so clicks alternate between ascending and descending.
    ''' </summary>
    Private LastDoubleClickRange As String = ""
    ''' <summary>
    ''' Stays False until the first WorkbookActivate, so WorkbookOpen does nothing before then.
    ''' </summary>
    Dim excelIsActive As Boolean = False
    ''' <summary>
    ''' Column and row of the last serviced SheetChange. DoLookup compares them with a change that
    ''' arrives within 0.1 seconds to detect a drag, then resets both to zero.
    ''' </summary>
    Dim lastCol As Long = 0
    Dim LastRow As Long = 0

    ''' <summary>
    ''' Owns every component built in InitializeComponent, so Dispose releases them all together.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Source of the Excel application events (open, activate, change, selection, double-click)
    ''' handled further down.
    ''' </summary>
    Private WithEvents adxExcelEvents As AddinExpress.MSO.ADXExcelAppEvents
    ''' <summary>
    ''' The caption set here is replaced at startup by the text returned from settings.initialise.
    ''' </summary>
    Private WithEvents AdxRibbonTab1 As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents AdxRibbonGroup1 As AddinExpress.MSO.ADXRibbonGroup
    ''' <summary>
    ''' Each ribbon button has a command bar twin, and both handlers of a pair call the same
    ''' routine. AdxRibbonButton1 carries the Extract caption and AdxRibbonButton3 the Unlock
    ''' caption.
    ''' </summary>
    Friend WithEvents AdxRibbonButtonImport As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton1 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonClear As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonFind As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGetFile As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroupUnlock As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButtonDesign As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonSetup As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonHelp As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton3 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonSupport As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' Toolbar version of the ribbon tab; its name is also replaced at startup by the settings
    ''' text.
    ''' </summary>
    Private WithEvents AdxCommandBar1 As AddinExpress.MSO.ADXCommandBar
    Friend WithEvents AdxCommandBarButtonImport As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonExtract As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonClear As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonCache As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonFind As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarFile As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonDesign As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonSetup As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonHelp As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonUlk As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButtonSupport As AddinExpress.MSO.ADXCommandBarButton
    ''' <summary>
    ''' Declared after the toolbar fields, but InitializeComponent adds it to the Operations group
    ''' after the File button.
    ''' </summary>
    Friend WithEvents AdxRibbonButtonCache As AddinExpress.MSO.ADXRibbonButton

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        ' Enabled before any component is built, so Windows Forms windows the add-in later shows
        ' are drawn with visual styles.
        System.Windows.Forms.Application.EnableVisualStyles()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base class disposes even if disposing the container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "COM Registration"
    ''' <summary>
    ''' Defers entirely to Add-in Express when the toolbar controls are removed.
    ''' </summary>
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub
#End Region
#Region "Add-in Express automatic code"
    ' Required by Add-in Express - do not modify
    ' the methods within this region

    Public Shared Shadows ReadOnly Property CurrentInstance() As AddinModule
        Get
            ' Shadows the base property so callers get the typed module instead of having to cast
            ' it.
            Return DirectCast(ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property
    Public ReadOnly Property ExcelApp() As Excel._Application
        Get
            ' Typed view of the host; every initialisation call in this class passes it to
            ' excelHelper.ExcelInitialise.
            Return DirectCast(Me.HostApplication, Excel._Application)
        End Get
    End Property
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        ' The container is created lazily, so Add-in Express can ask for it before
        ' InitializeComponent runs.
        If components Is Nothing Then
            components = New System.ComponentModel.Container()
        End If
        GetContainer = components
    End Function

    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ' Runs during COM registration of the assembly; Add-in Express writes the registry entries
        ' that let Office find the add-in.
        ADXAddinModule.ADXRegister(t)
    End Sub
    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ' Counterpart run on COM unregistration, removing those entries.
        ADXAddinModule.ADXUnregister(t)
    End Sub
#End Region

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(components)
        Me.adxExcelEvents = New AddinExpress.MSO.ADXExcelAppEvents(components)
        Me.AdxRibbonTab1 = New AddinExpress.MSO.ADXRibbonTab(components)
        Me.AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(components)
        Me.AdxRibbonButtonImport = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButton1 = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButtonClear = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButtonFind = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonGetFile = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButtonCache = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonGroupUnlock = New AddinExpress.MSO.ADXRibbonGroup(components)
        Me.AdxRibbonButtonDesign = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButtonSetup = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButtonHelp = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButton3 = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxRibbonButtonSupport = New AddinExpress.MSO.ADXRibbonButton(components)
        Me.AdxCommandBar1 = New AddinExpress.MSO.ADXCommandBar(components)
        Me.AdxCommandBarButtonImport = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonExtract = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonClear = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonCache = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonFind = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarFile = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonDesign = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonSetup = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonHelp = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonUlk = New AddinExpress.MSO.ADXCommandBarButton(components)
        Me.AdxCommandBarButtonSupport = New AddinExpress.MSO.ADXCommandBarButton(components)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Import.gif")
        Me.ImageList1.Images.SetKeyName(1, "Extract.gif")
        Me.ImageList1.Images.SetKeyName(2, "SpreadSheet 1.ico")
        Me.ImageList1.Images.SetKeyName(3, "Find.ico")
        Me.ImageList1.Images.SetKeyName(4, "Spreadsheet 1 Edit.ico")
        Me.ImageList1.Images.SetKeyName(5, "Spreadsheet 1 Configuration.ico")
        Me.ImageList1.Images.SetKeyName(6, "Help File.ico")
        Me.ImageList1.Images.SetKeyName(7, "Symbol Unsecured.ico")
        Me.ImageList1.Images.SetKeyName(8, "Folder 1 Down.ico")
        Me.ImageList1.Images.SetKeyName(9, "Help 1.ico")
        Me.ImageList1.Images.SetKeyName(10, "Data Green.ico")
        '
        'AdxRibbonTab1
        '
        Me.AdxRibbonTab1.Caption = "WelneNex Online"
        Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup1)
        Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroupUnlock)
        Me.AdxRibbonTab1.Id = "adxRibbonTab_3400d3a9558942a996a6e1732d0f5c9d"
        Me.AdxRibbonTab1.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonGroup1
        '
        Me.AdxRibbonGroup1.Caption = "Operations"
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButtonImport)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton1)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButtonClear)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButtonFind)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonGetFile)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButtonCache)
        Me.AdxRibbonGroup1.Id = "adxRibbonGroup_96e91b7029d64942a29fb8f22e40b9cb"
        Me.AdxRibbonGroup1.Image = 8
        Me.AdxRibbonGroup1.ImageList = Me.ImageList1
        Me.AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup1.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonButtonImport
        '
        Me.AdxRibbonButtonImport.Caption = "Import"
        Me.AdxRibbonButtonImport.Id = "adxRibbonButton_e8413bf126aa4a11af0c0bc55e4fd7d8"
        Me.AdxRibbonButtonImport.Image = 0
        Me.AdxRibbonButtonImport.ImageList = Me.ImageList1
        Me.AdxRibbonButtonImport.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonImport.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonImport.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButton1
        '
        Me.AdxRibbonButton1.Caption = "Extract"
        Me.AdxRibbonButton1.Id = "adxRibbonButton_7c16bfc9f946401696929e57a4efb568"
        Me.AdxRibbonButton1.Image = 1
        Me.AdxRibbonButton1.ImageList = Me.ImageList1
        Me.AdxRibbonButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton1.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButton1.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButtonClear
        '
        Me.AdxRibbonButtonClear.Caption = "Clear"
        Me.AdxRibbonButtonClear.Id = "adxRibbonButton_fc42ccc277a04099a23e44bd4cff4c7e"
        Me.AdxRibbonButtonClear.Image = 2
        Me.AdxRibbonButtonClear.ImageList = Me.ImageList1
        Me.AdxRibbonButtonClear.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonClear.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonClear.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButtonFind
        '
        Me.AdxRibbonButtonFind.Caption = "Find"
        Me.AdxRibbonButtonFind.Id = "adxRibbonButton_40ef1beda2d94cd785588e19bb0807f1"
        Me.AdxRibbonButtonFind.Image = 3
        Me.AdxRibbonButtonFind.ImageList = Me.ImageList1
        Me.AdxRibbonButtonFind.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonFind.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonFind.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonGetFile
        '
        Me.AdxRibbonGetFile.Caption = "File"
        Me.AdxRibbonGetFile.Id = "adxRibbonButton_01c52c8f50e5412a92a57bb487332c4d"
        Me.AdxRibbonGetFile.Image = 8
        Me.AdxRibbonGetFile.ImageList = Me.ImageList1
        Me.AdxRibbonGetFile.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGetFile.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonGetFile.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButtonCache
        '
        Me.AdxRibbonButtonCache.Caption = "Cache"
        Me.AdxRibbonButtonCache.Id = "adxRibbonButton_4596450220fc47769be262e25bb63c3a"
        Me.AdxRibbonButtonCache.Image = 10
        Me.AdxRibbonButtonCache.ImageList = Me.ImageList1
        Me.AdxRibbonButtonCache.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonCache.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonCache.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonGroupUnlock
        '
        Me.AdxRibbonGroupUnlock.Caption = "Design and Setup"
        Me.AdxRibbonGroupUnlock.Controls.Add(Me.AdxRibbonButtonDesign)
        Me.AdxRibbonGroupUnlock.Controls.Add(Me.AdxRibbonButtonSetup)
        Me.AdxRibbonGroupUnlock.Controls.Add(Me.AdxRibbonButtonHelp)
        Me.AdxRibbonGroupUnlock.Controls.Add(Me.AdxRibbonButton3)
        Me.AdxRibbonGroupUnlock.Controls.Add(Me.AdxRibbonButtonSupport)
        Me.AdxRibbonGroupUnlock.Id = "adxRibbonGroup_5bb4a359c8a9461196657874b150c9d5"
        Me.AdxRibbonGroupUnlock.ImageList = Me.ImageList1
        Me.AdxRibbonGroupUnlock.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroupUnlock.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonButtonDesign
        '
        Me.AdxRibbonButtonDesign.Caption = "Tags"
        Me.AdxRibbonButtonDesign.Id = "adxRibbonButton_b99cd488e3114be4832c802664f598cc"
        Me.AdxRibbonButtonDesign.Image = 4
        Me.AdxRibbonButtonDesign.ImageList = Me.ImageList1
        Me.AdxRibbonButtonDesign.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonDesign.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonDesign.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButtonSetup
        '
        Me.AdxRibbonButtonSetup.Caption = "Setup"
        Me.AdxRibbonButtonSetup.Id = "adxRibbonButton_38f49010f522495890b2424d03b00f63"
        Me.AdxRibbonButtonSetup.Image = 5
        Me.AdxRibbonButtonSetup.ImageList = Me.ImageList1
        Me.AdxRibbonButtonSetup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonSetup.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonSetup.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButtonHelp
        '
        Me.AdxRibbonButtonHelp.Caption = "Examples"
        Me.AdxRibbonButtonHelp.Id = "adxRibbonButton_a63768ae1f954307b6dbf4776dca05ac"
        Me.AdxRibbonButtonHelp.Image = 6
        Me.AdxRibbonButtonHelp.ImageList = Me.ImageList1
        Me.AdxRibbonButtonHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonHelp.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonHelp.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButton3
        '
        Me.AdxRibbonButton3.Caption = "Unlock"
        Me.AdxRibbonButton3.Id = "adxRibbonButton_7c79aa9fe43f4720af404358761b74d0"
        Me.AdxRibbonButton3.Image = 7
        Me.AdxRibbonButton3.ImageList = Me.ImageList1
        Me.AdxRibbonButton3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton3.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButton3.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxRibbonButtonSupport
        '
        Me.AdxRibbonButtonSupport.Caption = "Support"
        Me.AdxRibbonButtonSupport.Id = "adxRibbonButton_8662527aa28e4db0adc92a850cf2b15e"
        Me.AdxRibbonButtonSupport.Image = 9
        Me.AdxRibbonButtonSupport.ImageList = Me.ImageList1
        Me.AdxRibbonButtonSupport.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButtonSupport.Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButtonSupport.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
        '
        'AdxCommandBar1
        '
        Me.AdxCommandBar1.CommandBarName = "WelneNex Online"
        Me.AdxCommandBar1.CommandBarTag = "9db779dd-f9da-45d6-85d7-ef36321cfbc7"
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonImport)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonExtract)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonClear)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonCache)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonFind)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarFile)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonDesign)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonSetup)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonHelp)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonUlk)
        Me.AdxCommandBar1.Controls.Add(Me.AdxCommandBarButtonSupport)
        Me.AdxCommandBar1.SupportedApps = CType(1025, AddinExpress.MSO.ADXOfficeHostApp)
        Me.AdxCommandBar1.UpdateCounter = 21
        '
        'AdxCommandBarButtonImport
        '
        Me.AdxCommandBarButtonImport.Caption = "Import"
        Me.AdxCommandBarButtonImport.ControlTag = "12692863-5afd-4fd7-8b93-686b133894cd"
        Me.AdxCommandBarButtonImport.Image = 0
        Me.AdxCommandBarButtonImport.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonImport.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonImport.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndWrapCaption
        Me.AdxCommandBarButtonImport.UpdateCounter = 15
        '
        'AdxCommandBarButtonExtract
        '
        Me.AdxCommandBarButtonExtract.Caption = "Extract"
        Me.AdxCommandBarButtonExtract.ControlTag = "81c05d7a-8f94-4208-b066-20aba4938f96"
        Me.AdxCommandBarButtonExtract.Image = 1
        Me.AdxCommandBarButtonExtract.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonExtract.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonExtract.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonExtract.UpdateCounter = 13
        '
        'AdxCommandBarButtonClear
        '
        Me.AdxCommandBarButtonClear.Caption = "Clear"
        Me.AdxCommandBarButtonClear.ControlTag = "7512c6b0-e398-4336-b356-09e6e549e11d"
        Me.AdxCommandBarButtonClear.Image = 2
        Me.AdxCommandBarButtonClear.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonClear.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonClear.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonClear.UpdateCounter = 13
        '
        'AdxCommandBarButtonCache
        '
        Me.AdxCommandBarButtonCache.Caption = "Cache"
        Me.AdxCommandBarButtonCache.ControlTag = "1213d8dd-f1e3-48fe-8544-1f7cbb6b67e0"
        Me.AdxCommandBarButtonCache.Image = 10
        Me.AdxCommandBarButtonCache.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonCache.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonCache.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonCache.UpdateCounter = 8
        '
        'AdxCommandBarButtonFind
        '
        Me.AdxCommandBarButtonFind.Caption = "Find"
        Me.AdxCommandBarButtonFind.ControlTag = "8c621a69-e31c-44ef-9070-4509ef5c887f"
        Me.AdxCommandBarButtonFind.Image = 3
        Me.AdxCommandBarButtonFind.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonFind.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonFind.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonFind.UpdateCounter = 13
        '
        'AdxCommandBarFile
        '
        Me.AdxCommandBarFile.Caption = "File"
        Me.AdxCommandBarFile.ControlTag = "e5fe2acc-9d7d-40c4-a89b-1a82cbbc2206"
        Me.AdxCommandBarFile.Image = 8
        Me.AdxCommandBarFile.ImageList = Me.ImageList1
        Me.AdxCommandBarFile.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarFile.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarFile.UpdateCounter = 13
        '
        'AdxCommandBarButtonDesign
        '
        Me.AdxCommandBarButtonDesign.Caption = "Tags"
        Me.AdxCommandBarButtonDesign.ControlTag = "90fd1d0f-dd17-471f-9aec-e7ae4aeb734f"
        Me.AdxCommandBarButtonDesign.Image = 4
        Me.AdxCommandBarButtonDesign.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonDesign.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonDesign.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonDesign.UpdateCounter = 14
        '
        'AdxCommandBarButtonSetup
        '
        Me.AdxCommandBarButtonSetup.Caption = "Setup"
        Me.AdxCommandBarButtonSetup.ControlTag = "11b80947-775d-4acb-ab98-34befebfc1aa"
        Me.AdxCommandBarButtonSetup.Image = 5
        Me.AdxCommandBarButtonSetup.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonSetup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonSetup.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonSetup.UpdateCounter = 13
        '
        'AdxCommandBarButtonHelp
        '
        Me.AdxCommandBarButtonHelp.Caption = "Examples"
        Me.AdxCommandBarButtonHelp.ControlTag = "ef821b5c-9b8e-4b46-b217-c06885a235ef"
        Me.AdxCommandBarButtonHelp.Image = 6
        Me.AdxCommandBarButtonHelp.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonHelp.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonHelp.UpdateCounter = 14
        '
        'AdxCommandBarButtonUlk
        '
        Me.AdxCommandBarButtonUlk.Caption = "Unlock"
        Me.AdxCommandBarButtonUlk.ControlTag = "8f038925-61df-40e5-8c78-78df7ff72204"
        Me.AdxCommandBarButtonUlk.Image = 7
        Me.AdxCommandBarButtonUlk.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonUlk.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonUlk.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonUlk.UpdateCounter = 16
        '
        'AdxCommandBarButtonSupport
        '
        Me.AdxCommandBarButtonSupport.Caption = "Support"
        Me.AdxCommandBarButtonSupport.ControlTag = "c9cf1245-a082-4088-b9c0-d0f38daa5c61"
        Me.AdxCommandBarButtonSupport.Image = 9
        Me.AdxCommandBarButtonSupport.ImageList = Me.ImageList1
        Me.AdxCommandBarButtonSupport.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButtonSupport.Style = AddinExpress.MSO.ADXMsoButtonStyle.ADXMsoButtonIconAndCaption
        Me.AdxCommandBarButtonSupport.UpdateCounter = 14
        '
        'AddinModule
        '
        Me.AddinName = "RenbeRio"
        Me.SupportedApps = CType(1, AddinExpress.MSO.ADXOfficeHostApp)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' The ribbon and toolbar File buttons both lead to ImportFile. Its visibility is tied to the
    ''' lock state through SetupButtonHide.
    ''' </summary>
    Private Sub AdxRibbonGetFile_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonGetFile.OnClick
        Call ImportFile()
    End Sub

    ''' <summary>
    ''' Unlock is only visible while the setup buttons are hidden; see SetupButtonHide.
    ''' </summary>
    Private Sub AdxRibbonButton3_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton3.OnClick
        Call ButtonUnlock()
    End Sub

    Private Sub AdxRibbonButtonImport_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonImport.OnClick
        Call ButtonImport()
    End Sub
    Private Sub AdxRibbonButton1_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton1.OnClick
        Call ButtonExtract()
    End Sub
    Private Sub AdxCommandBarFile_Click(ByVal sender As Object) Handles AdxCommandBarFile.Click
        Call ImportFile()
    End Sub

    Private Sub AdxRibbonButtonClear_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonClear.OnClick
        Call ButtonClear()
    End Sub

    Private Sub AdxRibbonButtonFind_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonFind.OnClick
        Call ButtonFind()
    End Sub

    Private Sub AdxRibbonButtonDesign_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonDesign.OnClick
        Call ButtonTags()
    End Sub

    Private Sub AdxRibbonButtonSetup_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonSetup.OnClick
        Call ButtonSetup()
    End Sub

    Private Sub AdxRibbonButtonHelp_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonHelp.OnClick
        Call ButtonHelp()
    End Sub

    Private Sub AdxCommandBarButtonUlk_Click(ByVal sender As Object) Handles AdxCommandBarButtonUlk.Click
        Call ButtonUnlock()
    End Sub
    Private Sub AdxCommandBarButtonImport_Click(ByVal sender As Object) Handles AdxCommandBarButtonImport.Click
        Call ButtonImport()
    End Sub

    Private Sub AdxCommandBarButtonExtract_Click(ByVal sender As Object) Handles AdxCommandBarButtonExtract.Click
        Call ButtonExtract()
    End Sub

    Private Sub AdxCommandBarButtonClear_Click(ByVal sender As Object) Handles AdxCommandBarButtonClear.Click
        Call ButtonClear()
    End Sub

    Private Sub AdxCommandBarButtonFind_Click(ByVal sender As Object) Handles AdxCommandBarButtonFind.Click
        Call ButtonFind()
    End Sub

    Private Sub AdxCommandBarButtonSetup_Click(ByVal sender As Object) Handles AdxCommandBarButtonSetup.Click
        Call ButtonSetup()
    End Sub

    Private Sub AdxCommandBarButtonHelp_Click(ByVal sender As Object) Handles AdxCommandBarButtonHelp.Click
        Call ButtonHelp()
    End Sub
    Private Sub AdxCommandBarButtonDesign_Click(ByVal sender As Object) Handles AdxCommandBarButtonDesign.Click
        Call ButtonTags()
    End Sub

    Private Sub AdxRibbonButtonSupport_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonSupport.OnClick
        Call ButtonSupport()
    End Sub

    Private Sub AdxCommandBarButtonSupport_Click(ByVal sender As Object) Handles AdxCommandBarButtonSupport.Click
        Call ButtonSupport()
    End Sub

    Private Sub AdxRibbonButtonCache_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButtonCache.OnClick
        Call ButtonCache()
    End Sub

    Private Sub AdxCommandBarButtonCache_Click(ByVal sender As Object) Handles AdxCommandBarButtonCache.Click
        Call ButtonCache()
    End Sub
    ''' <summary>
    ''' Locked (state True) hides Setup and Tags and shows Unlock and File. Unlocked (state False)
    ''' reverses all four. For example, SetupButtonHide(False) after a correct password shows Setup
    ''' and Tags and hides Unlock and File, on both the ribbon and the toolbar.
    ''' </summary>
    Public Sub SetupButtonHide(ByVal state As Boolean)
        AdxCommandBarButtonSetup.Visible = Not state
        AdxRibbonButtonSetup.Visible = Not state
        AdxRibbonButtonDesign.Visible = Not state
        AdxCommandBarButtonDesign.Visible = Not state
        AdxCommandBarButtonUlk.Visible = state
        AdxRibbonButton3.Visible = state
        Call showFileImportButton(state)
    End Sub
    ''' <summary>
    ''' The parameter is untyped, so any value Visible accepts can be passed. Startup calls this
    ''' only with True, and only when a register path is set.
    ''' </summary>
    Public Sub showFileFindButton(ByVal state)
        AdxRibbonButtonFind.Visible = state
        AdxCommandBarButtonFind.Visible = state
    End Sub
    Public Sub showFileImportButton(ByVal state)
        AdxRibbonGetFile.Visible = state
        AdxCommandBarFile.Visible = state
    End Sub

    ''' <summary>
    ''' Applies the lock state of the active workbook. It looks for the settings sheet through the
    ''' active window and takes the decision from globalSettings.isLockOutSettingsON. When there is
    ''' no window, the sheet lookup throws, or anything else fails, objectFound stays False and the
    ''' buttons fall back to the unlocked layout.
    ''' </summary>
    Public Sub ShowHideSetupButton()
        Dim objectFound As Boolean = False
        Try
            Dim Obj = HostApplication.ActiveWindow
            If Obj IsNot Nothing Then
                Dim ws As Excel._Worksheet
                ws = DirectCast(CType(Obj, Excel.Window).Application.Sheets(Globals.settings.settingsSheetName), Excel._Worksheet)
                If ws IsNot Nothing Then
                    Dim LockSheetSetupButton As String = ws.Range(Globals.sheetSettings.WelneNex_SetupButtonLockedCell).Text
                    If Globals.settings.globalSettings.isLockOutSettingsON() Then
                        Call SetupButtonHide(True)
                    Else
                        Call SetupButtonHide(False)
                    End If
                    objectFound = True
                    ' Releases the runtime callable wrapper for the sheet so Excel is not kept
                    ' alive by a lingering reference.
                    Marshal.ReleaseComObject(ws)
                End If
            End If
            Marshal.ReleaseComObject(Obj)
        Catch ex As Exception
        End Try
        ' Fallback for every path that did not reach the settings sheet, including swallowed
        ' exceptions.
        If Not objectFound Then Call SetupButtonHide(False)

    End Sub

    ''' <summary>
    ''' Prompts for a password and compares the upper-cased entry with a fixed upper-case string, so
    ''' letter case typed by the user does not matter. Cancelling InputBox returns an empty string,
    ''' which fails the test and changes nothing.
    ''' </summary>
    Private Sub ButtonUnlock()
        Dim i As String = InputBox("Please enter password:", "WelneNex setup button")

        If UCase(i) = "UNLOCK_PASSWORD_PLACEHOLDER" Then
            Call SetupButtonHide(False)
            Try
                Dim Obj = HostApplication.ActiveWindow
                If Obj IsNot Nothing Then
                    Dim ws As Excel._Worksheet
                    ws = DirectCast(CType(Obj, Excel.Window).Application.Sheets(Globals.settings.settingsSheetName), Excel._Worksheet)
                    If ws IsNot Nothing Then
                        ' Persists the unlocked state in the settings sheet cell named by
                        ' WelneNex_SetupButtonLockedCell, writing the text FALSE.
                        ws.Range(Globals.sheetSettings.WelneNex_SetupButtonLockedCell).Value = "FALSE"
                        Marshal.ReleaseComObject(ws)
                    End If
                End If
                Marshal.ReleaseComObject(Obj)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Shared helper that works on any command bar button. TryCast yields Nothing when the control
    ''' has no Office counterpart yet, and then nothing is changed.
    ''' </summary>
    Public Shared Sub SetEnablePropertyOfCommandBarButton(ByVal adxCommandBarButton As ADXCommandBarButton, ByVal enable As Boolean)
        ' Add-in Express does not provide the Enable property for the CommandBarButton object. 
        ' Therefore, set the Enable property via the OLE object of the CommandBarButton underlying Office object.
        Dim officeObj As Office.CommandBarButton = TryCast(adxCommandBarButton.ControlObj, Office.CommandBarButton)
        Try
            If Not officeObj Is Nothing Then
                officeObj.Enabled = enable
            End If
        Finally
            If Not officeObj Is Nothing Then
                ' Only clears the local reference; the Office object is not released with Marshal
                ' here.
                officeObj = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Forwards every sheet double-click to DoDoubleClick, which decides between sorting and a
    ''' template action.
    ''' </summary>
    Private Sub adxExcelEvents_SheetBeforeDoubleClick(ByVal sender As Object, _
        ByVal e As AddinExpress.MSO.ADXExcelSheetBeforeEventArgs) _
        Handles adxExcelEvents.SheetBeforeDoubleClick
        Dim loadFromDBandSaveStatus As Boolean = False
        Call DoDoubleClick(sender, e)
    End Sub

    Private Sub adxExcelEvents_SheetChange(ByVal sender As Object, _
        ByVal sheet As Object, _
        ByVal range As Object) _
        Handles adxExcelEvents.SheetChange
        Dim loadFromDBandSaveStatus As Boolean = False
        ' On WelneNex workbooks, AutoComplete is switched off before the lookup runs on the
        ' changed cell. Any other workbook gets it switched back on, so switching workbooks
        ' restores Excel's normal typing.
        If IsWELNENEXsheet Then
            Call Globals.excelHelper.ExcelEnableAutoComplete(False)
            Call DoLookup(sender, sheet, range)

        Else
            Call Globals.excelHelper.ExcelEnableAutoComplete(True)
        End If
    End Sub
    Private Sub adxExcelEvents_WorkbookOpen(ByVal sender As Object, _
        ByVal hostObj As Object) _
        Handles adxExcelEvents.WorkbookOpen
        ' Workbooks opened before the first activation are ignored here; WorkbookActivate does the
        ' same checks when they become active.
        If Not excelIsActive Then Exit Sub
        Try

            ' The helper is re-pointed at Excel first so that the settings sheet test looks at the
            ' newly opened workbook.
            Call Globals.excelHelper.ExcelInitialise(Me, Me.ExcelApp)
            If Not Globals.sheetSettings.testDoesSettingsSheetExist() Then
                Dim WorkbookHasChanged As Boolean = False
                ' Marks the workbook changed only when it is a WelneNex template (the else branch
                ' passes True), and sets IsWELNENEXsheet to match.
                Call Globals.templateStructControl.ChgWorkbookHasChanged(False)
                IsWELNENEXsheet = False
            Else
                Dim WorkbookHasChanged As Boolean = False
                Call Globals.templateStructControl.ChgWorkbookHasChanged(True)
                IsWELNENEXsheet = True
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub adxExcelEvents_SheetSelectionChange(ByVal sender As Object, _
        ByVal sheet As Object, _
        ByVal range As Object) _
        Handles adxExcelEvents.SheetSelectionChange
        ' Errors are swallowed so that cursor guidance can never interrupt the user's typing with
        ' an exception.
        Try
            If Me.IsWELNENEXsheet Then
                Call SelectionChanged()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub adxExcelEvents_WorkbookActivate(ByVal sender As Object, _
        ByVal hostObj As Object) _
        Handles adxExcelEvents.WorkbookActivate
        Try
            excelIsActive = True
            ' Releases the helper's previous Excel state before initialising it again for the
            ' workbook that just became active.
            Call Globals.excelHelper.ExcelRelease()
            Call Globals.excelHelper.ExcelInitialise(Me, Me.ExcelApp)
            If Not Globals.sheetSettings.testDoesSettingsSheetExist() Then
                Dim WorkbookHasChanged As Boolean = False
                Me.IsWELNENEXsheet = False
            Else
                Dim WorkbookHasChanged As Boolean = False
                Me.IsWELNENEXsheet = True
                ' A WelneNex workbook also has its sheet flagged changed, so the next
                ' LoadStructure reads its layout afresh.
                Call Globals.templateStructControl.ChgSheetHasChanged(True)
            End If

            ' Runs on every activation, so the setup buttons always follow the lock state of the
            ' workbook in front.
            Call Me.ShowHideSetupButton()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub adxExcelEvents_SheetActivate(ByVal sender As Object, _
        ByVal hostObj As Object) _
        Handles adxExcelEvents.SheetActivate

        Try
            ' Tags windows are hidden on every sheet switch, because they refer to the sheet being
            ' left.
            Call Globals.windowManager.showTagsWindows(False, False)
            If Me.IsWELNENEXsheet Then
                Dim SheetHasChanged As Boolean = False
                ' IsWELNENEXsheet reflects the workbook, so every sheet of a WelneNex workbook
                ' is flagged changed here.
                Call Globals.templateStructControl.ChgSheetHasChanged(True)
            Else
                Call Globals.templateStructControl.ChgSheetHasChanged(False)

            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub AddinModule_AddinStartupComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AddinStartupComplete
        ' Find stays hidden unless a register path is configured (checked below).
        AdxRibbonButtonFind.Visible = False
        AdxCommandBarButtonFind.Visible = False
        Dim msg As String = ""
        ' settings.initialise fills msg by reference, and that text becomes both the ribbon tab
        ' caption and the toolbar name.
        Call Globals.settings.initialise(msg)
        AdxRibbonTab1.Caption = msg
        AdxCommandBar1.CommandBarName = msg

        ' Gives the window manager this module so its windows can call back into it, for example
        ' to show or hide buttons.
        Call Globals.windowManager.SetHandleToAddinModule(Me)

        Dim register As String = Globals.settings.globalSettings.getRegisterPath()
        If register <> "" Then
            Call showFileFindButton(True)
        End If

    End Sub

    Private Sub adxExcelEvents_SheetDeactivate(ByVal sender As Object, _
        ByVal hostObj As Object) _
        Handles adxExcelEvents.SheetDeactivate

    End Sub
    ''' <summary>
    ''' Gatekeeper used before every button action and lookup. It returns True only when the Excel
    ''' helper initialises and no cell is being edited. In edit mode it beeps and asks the user to
    ''' leave the cell, because Excel does not accept changes from the add-in while a cell is being
    ''' typed in.
    ''' </summary>
    Private Function InialiseEverything(ByVal Addin As RenbeRio.AddinModule, ByVal XL As Excel._Application) As Boolean
        InialiseEverything = False
        If Globals.excelHelper.ExcelInitialise(Me, Me.ExcelApp) Then
            If Globals.excelHelper.ExcelIsEditing() Then
                System.Media.SystemSounds.Beep.Play()
                MsgBox("Please finish editing the sheet!" & vbNewLine & vbNewLine & "Move cursor out of current cell and try button again.")
            Else
                InialiseEverything = True
            End If

        End If

    End Function
    ''' <summary>
    ''' Opens the cache for the current template. If no sheet is open, a new one is created first.
    ''' Events are inhibited so the selection, change and double-click handlers ignore the writes
    ''' made here. A locked sheet is unlocked for the duration and relocked in Finally. The
    ''' structure is loaded with the import load type, and the multi-company code at index 0 is
    ''' passed to renbeRio.ButtonCache.
    ''' </summary>
    Public Sub ButtonCache()
        Globals.PostingTypeToUsage = ""

        If Not Globals.excelHelper.WorkbookIsASheetOpen() Then Call Globals.excelHelper.WorkbookCreateNewSheet()
        Dim stage As String = "", BackupWasNeeded As Boolean = False
        Call Globals.Tools.timer.start()
        Call Globals.SetInhibitEvent(True)
        Dim locked = Globals.excelHelper.FuncIsSheetLocked ' stops update of some settings on C2411 sheet...
        If locked Then Call Globals.excelHelper.funcSheetLocked(False)
        Call Globals.setLastPos("ButtonCache : Initialisation", "")
        Try


            Call Globals.windowManager.AllHide(True)

            If Me.InialiseEverything(Me, Me.ExcelApp) Then
                Debug.Print("Read Sheet:" & Globals.Tools.timer.getTimeElapsed)
                Call Globals.Tools.timer.start()
                ' Set once initialisation succeeds; this routine keeps it but does not read it
                ' again.
                BackupWasNeeded = True

                Call Globals.setLastPos("ButtonCache : Load excel structure", "")
                ' Unlike ButtonImport, a sheet whose structure will not load gets an explicit
                ' message saying the cache needs a WelneNex sheet.
                If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton) Then
                    Debug.Print("Read Tag done:" & Globals.Tools.timer.getTimeElapsed)
                    Call Globals.Tools.timer.start()
                    ' Breadcrumb read back by the error reports in this class, so a failure can be
                    ' located by stage.
                    LastErrorPosition2 = "ButtonCache stage 1"
                    Call Globals.templateStructure.RowCurrentSetDefaultForImport()
                    Call Globals.templateStructure.warnAboutDeletionReset()
                    Dim thisMultiCode As String = Globals.templateStructControl.GetMultiCompanyCode(0)
                    LastErrorPosition2 = "ButtonCache stage 2"
                    Call Globals.renbeRio.ButtonCache(thisMultiCode)

                Else
                    MsgBox("Sorry you can only access the Cache when on a valid WelneNex sheet!", MsgBoxStyle.Critical, Globals.ApplicationName)
                End If
            End If
        Catch ex As Exception
            ' Any failure is reported under the IMPORT label. The multi-post import is then
            ' aborted and the status window closed, so no half-finished progress display is left
            ' behind.
            Call Globals.templateStructure.displayAndSendError(ex, "IMPORT", Err.Number)

            Call Globals.multiPost.import_HadAnErrorAbort()
            Call Globals.windowManager.frmStatusClose()
        Finally

            ' Finally undoes the preparation steps in reverse order whatever happened: it ends the
            ' job, relocks the sheet if it was locked, re-enables events and shows the hidden
            ' windows again.
            Call Globals.templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)
            If locked Then Call Globals.excelHelper.funcSheetLocked(True)
            Call Globals.SetInhibitEvent(False)
            Call Globals.windowManager.AllHide(False)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the support page in the browser. The query string carries the licence ID, accounts app
    ''' ID, a version and a code taken from the comment on cell A1. On Error Resume Next lets any
    ''' failure fall through, so a missing A1 comment or licence still opens the page with blank
    ''' values.
    ''' </summary>
    Public Sub ButtonSupport()
        On Error Resume Next
        Dim a1Code As String = ""
        a1Code = Globals.excelHelper.ActiveSheetGetCellCommentRef(1, 1)
        If a1Code <> "" Then
            a1Code = Globals.tools.Text.ExtractCode(a1Code, False, Chr(13) & Chr(10))
        End If
        Dim IDstored As String = ""
        IDstored = Globals.registrationV2.LicenseID
        ' Each version part is zero-padded to three digits; for example, version 2.5.17 becomes
        ' 002_005_017.
        Call Globals.Tools.Internet.OpenURLInBrowser("https://support.example/Reg/supportQ2/question.aspx?id=" & IDstored & "&appID=" & Globals.settings.AccountsAppID & "&v=" & Format(My.Application.Info.Version.Major, "000") & "_" & Format(My.Application.Info.Version.Minor, "000") & "_" & Format(My.Application.Info.Version.Build, "000") & "&a1=" & a1Code)
    End Sub
    ''' <summary>
    ''' Imports transactions into the current template. It follows the same preparation and Finally
    ''' clean-up as ButtonCache but calls DoImportData. When the structure cannot be loaded it
    ''' returns quietly, without a message.
    ''' </summary>
    Public Sub ButtonImport()

        Globals.PostingTypeToUsage = ""
        If Not Globals.excelHelper.WorkbookIsASheetOpen() Then Call Globals.excelHelper.WorkbookCreateNewSheet()
        Dim stage As String = "", BackupWasNeeded As Boolean = False
        Call Globals.Tools.timer.start()
        Call Globals.SetInhibitEvent(True)
        Dim locked = Globals.excelHelper.FuncIsSheetLocked ' stops update of some settings on C2411 sheet...
        If locked Then Call Globals.excelHelper.funcSheetLocked(False)
        Call Globals.setLastPos("ButtonImport : Initialisation", "")
        Try


            Call Globals.windowManager.AllHide(True)

            If Me.InialiseEverything(Me, Me.ExcelApp) Then
                Debug.Print("Read Sheet:" & Globals.Tools.timer.getTimeElapsed)
                Call Globals.Tools.timer.start()
                BackupWasNeeded = True

                Call Globals.setLastPos("ButtonImport : Load excel structure", "")
                If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton) Then
                    Debug.Print("Read Tag done:" & Globals.Tools.timer.getTimeElapsed)
                    Call Globals.Tools.timer.start()
                    LastErrorPosition2 = "ButtonImport stage 1"
                    Call Globals.templateStructure.RowCurrentSetDefaultForImport()
                    Call Globals.templateStructure.warnAboutDeletionReset()
                    Dim thisMultiCode As String = Globals.templateStructControl.GetMultiCompanyCode(0)
                    LastErrorPosition2 = "ButtonImport stage 2"

                    Call Globals.renbeRio.DoImportData(thisMultiCode)


                End If
            End If
        Catch ex As Exception
            Call Globals.templateStructure.displayAndSendError(ex, "IMPORT", Err.Number)

            Call Globals.multiPost.import_HadAnErrorAbort()
            Call Globals.windowManager.frmStatusClose()
        Finally

            Call Globals.templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)
            If locked Then Call Globals.excelHelper.funcSheetLocked(True)
            Call Globals.SetInhibitEvent(False)
            Call Globals.windowManager.AllHide(False)
        End Try

    End Sub
    ''' <summary>
    ''' Extracts data from the template. Unlike import and cache, it neither unlocks the sheet nor
    ''' resets the deletion warning, and it uses the extract load and done-job types.
    ''' </summary>
    Private Sub ButtonExtract()

        If Not Globals.excelHelper.WorkbookIsASheetOpen() Then Call Globals.excelHelper.WorkbookCreateNewSheet()
        Dim stage As String = ""
        Call Globals.Tools.timer.start()
        Call Globals.SetInhibitEvent(True)
        Dim BackupWasNeeded As Boolean = False
        Call Globals.setLastPos("ButtonExtract : Initialisation", "")
        Try
            Call Globals.windowManager.AllHide(True)


            If Me.InialiseEverything(Me, Me.ExcelApp) Then
                BackupWasNeeded = True
                Call Globals.setLastPos("ButtonExtract : Load excel structure", "")
                Debug.Print("Read Sheet:" & Globals.Tools.timer.getTimeElapsed)
                Call Globals.Tools.timer.start()
                If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnExtractButton) Then

                    LastErrorPosition2 = "ButtonExtract stage 1"
                    Call Globals.templateStructure.RowCurrentSetDefaultForImport()
                    Call Globals.renbeRio.DoExtractData()
                End If

            End If
        Catch ex As Exception
            Call Globals.templateStructure.displayAndSendError(ex, "EXTRACT", Err.Number)
            Call Globals.windowManager.frmStatusClose()
        Finally

            Call Globals.templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnExtractButton)
            Call Globals.SetInhibitEvent(False)
            Call Globals.windowManager.AllHide(False)
            ' Screen updating is turned back on only if initialisation succeeded, since only then
            ' could the extract have sped it up.
            If BackupWasNeeded Then
                Call Globals.excelHelper.ExcelSpeedScreenUpdating(True)
            End If

        End Try
    End Sub
    Private Sub ButtonFind()
        ' Find is a PRO feature. The registration check receives its own prompt text and True, and
        ' any other result shows a refusal.
        If Globals.registration.isProVersion("User Find button to access Register!", True) Then
            Call Globals.windowManager.showFindWindow()
        Else
            MsgBox("Sorry you need the PRO version to use this function!", MsgBoxStyle.Critical, Globals.ApplicationName)
        End If
    End Sub

    Private Sub ButtonClear()
        ' Unlike import, clearing never creates a sheet; without a template it just asks the user
        ' to open one.
        If Not Globals.excelHelper.WorkbookIsASheetOpen() Then
            MsgBox("Please open a WelneNex template first...")
            Exit Sub
        End If
        Dim stage As String = ""
        Call Globals.Tools.timer.start()
        Call Globals.SetInhibitEvent(True)
        Call Globals.setLastPos("ButtonClear  Initialisation", "")
        Try
            Call Globals.windowManager.AllHide(True)

            If Me.InialiseEverything(Me, Me.ExcelApp) Then
                Call Globals.setLastPos("ButtonClear  Load Excel structure", "")
                If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnClearButton) Then

                    Dim dataClearer As New RenbeRio.zClearData
                    ' Clears everything with the All option through a new zClearData for this
                    ' call; the other arguments are fixed for this button.
                    dataClearer.ClearData(False, zClearData.clearDataOtion.All, 0, False, -1)
                    dataClearer = Nothing
                    ' On transaction templates the A1 settings are re-read after clearing and the
                    ' cursor is put on the first stop of the header cursor path, ready for new
                    ' input. If that path is empty, the cursor stays where it is.
                    If Globals.templateStructControl.IsTransactionTemplate() Then
                        Call Globals.a1SheetSettings.ReRead()
                        Dim firstRange As String = Globals.Tools.Text.ExtractCode(Globals.a1SheetSettings.HeaderCursorPath, False, ",")
                        If firstRange <> "" Then Call Globals.excelHelper.ActiveSheetSelectCellRange(firstRange)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Builds an error report from the error description and both position breadcrumbs, and
            ' writes it together with the timer reading, message, source and stack trace to the
            ' log.
            Dim info As String = "ErrorMessage:    " & Err.Description & vbCrLf & vbCrLf & "At Position " & LastErrorPosition & ":" & LastErrorPosition2
            Dim msg As String = info
            Dim timetaken As String = Globals.Tools.timer.getTimeElapsed()
            Call Globals.tools.logs.LogErrorMessage("ErrorMessage:   " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
            Call Globals.tools.logs.LogErrorMessage("StopWatch:   " & timetaken)
            Call Globals.tools.logs.LogErrorMessage(ex.Message)
            Call Globals.tools.logs.LogErrorMessage(ex.Source)
            Call Globals.tools.logs.LogErrorMessage(ex.StackTrace)
            ' One timestamp is shared by all parts of this error, so they can be matched up on
            ' receipt. The progress part is sent only when the status window has text, and only
            ' the last part passes True.
            Dim timeStamp As String = Format(Now, "yyyyMMddhhmmss")
            If Not IsNothing(Globals.registrationV2) Then
                Call Globals.registrationV2.sendError("CLEAR", timeStamp, "1Display", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, info, False)
                Call Globals.registrationV2.sendError("CLEAR", timeStamp, "2StopWatch", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, timetaken, False)
                If Globals.windowManager.frmStatusGetTxt() <> "" Then Call Globals.registrationV2.sendError("CLEAR", timeStamp, "3Progress", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, Globals.windowManager.frmStatusGetTxt(), False)
                Call Globals.registrationV2.sendError("CLEAR", timeStamp, "5ErrMess", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, ex.Message, False)
                Call Globals.registrationV2.sendError("CLEAR", timeStamp, "6StackTrace", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, ex.StackTrace, True)

            End If
            ' The dialog title carries the application name and the version string passed through
            ' RemoveLastWord with a dot separator.
            MsgBox(msg, MsgBoxStyle.Critical, Globals.ApplicationName & " V" & Globals.Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))

        Finally

            Call Globals.templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnClearButton)

            Call Globals.SetInhibitEvent(False)
            Call Globals.windowManager.AllHide(False)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the setup window for the active template. The registration check runs first. The
    ''' settings sheet is then tested and created when missing, because the setup window works on
    ''' it. Events are not inhibited here, unlike the import and clear routines.
    ''' </summary>
    Private Sub ButtonSetup()
        Call Globals.setLastPos("ButtonSetup  Initialisation 1 ", "")
        If Not Globals.excelHelper.WorkbookIsASheetOpen() Then
            MsgBox("Please open a WelneNex template first...")
            Exit Sub
        End If
        Globals.registration.IsRegisteredSetupButton(False)
        Call Globals.setLastPos("ButtonDesign  Initialisation 2", "")
        Try
            If Me.InialiseEverything(Me, Me.ExcelApp) Then

                If Not Globals.sheetSettings.testIfSettingSheetExistsAndCreate(True) Then

                End If
                Call Globals.renbeRio.DoSetupWindow()
            End If
        Catch ex As Exception
            Dim info As String = "ErrorMessage:   " & Err.Description & vbCrLf & vbCrLf & "At Position " & LastErrorPosition & ":" & LastErrorPosition2
            Dim msg As String = info
            Dim timetaken As String = Globals.Tools.timer.getTimeElapsed()
            Call Globals.tools.logs.LogErrorMessage("ErrorMessage:   " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
            Call Globals.tools.logs.LogErrorMessage("StopWatch:   " & timetaken)

            Call Globals.tools.logs.LogErrorMessage(ex.Message)
            Call Globals.tools.logs.LogErrorMessage(ex.Source)
            Call Globals.tools.logs.LogErrorMessage(ex.StackTrace)

            Dim timeStamp As String = Format(Now, "yyyyMMddhhmmss")
            If Not IsNothing(Globals.registrationV2) Then
                Call Globals.registrationV2.sendError("SETUP", timeStamp, "1Display", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, info, False)
                Call Globals.registrationV2.sendError("SETUP", timeStamp, "2StopWatch", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, timetaken, False)
                If Globals.windowManager.frmStatusGetTxt() <> "" Then Call Globals.registrationV2.sendError("SETUP", timeStamp, "3Progress", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, Globals.windowManager.frmStatusGetTxt(), False)
                Call Globals.registrationV2.sendError("SETUP", timeStamp, "5ErrMess", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, ex.Message, False)
                Call Globals.registrationV2.sendError("SETUP", timeStamp, "6StackTrace", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, ex.StackTrace, True)

            End If
            MsgBox(msg, MsgBoxStyle.Critical, Globals.ApplicationName & " V" & Globals.Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))


        End Try


    End Sub
    ''' <summary>
    ''' Opens the tags window for the template type named in cell A1 (upper-cased). The window is
    ''' shown only when loadTagsFromDB reports success for that ID.
    ''' </summary>
    Private Sub ButtonTags()
        Call Globals.setLastPos("ButtonDesign  Get Task window", "")
        If Not Globals.excelHelper.WorkbookIsASheetOpen() Then
            MsgBox("Please open a WelneNex template first...")
            Exit Sub
        End If
        Dim happy As Boolean = False

        LastErrorPosition = "ButtonDesign  Initialisation"
        Try
            If Me.InialiseEverything(Me, Me.ExcelApp) Then
                Dim templateID As String = UCase(Globals.a1SheetSettings.GetTemplateTypeInCellA1())
                happy = (Globals.templateStructure.loadTagsFromDB(templateID, False) = "True")
                If happy Then
                    Dim accsSuite As String = Globals.settings.AccountsAppID
                    ' PTTAGS templates use DB instead of the configured accounts app ID.
                    If templateID = "PTTAGS" Then accsSuite = "DB"

                    LastErrorPosition = "ButtonDesign  Write to Design Window"

                    Call Globals.windowManager.showTagsWindows(True, False)
                End If
            End If
        Catch ex As Exception

            Dim info As String = "ErrorMessage " & Err.Description & vbCrLf & vbCrLf & "At Position " & LastErrorPosition & LastErrorPosition2
            Dim msg As String = info
            Dim timetaken As String = Globals.Tools.timer.getTimeElapsed()
            Call Globals.tools.logs.LogErrorMessage("ErrorMessage:   " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
            Call Globals.tools.logs.LogErrorMessage("StopWatch:   " & timetaken)

            Call Globals.tools.logs.LogErrorMessage(ex.Message)
            Call Globals.tools.logs.LogErrorMessage(ex.Source)
            Call Globals.tools.logs.LogErrorMessage(ex.StackTrace)
            Dim timeStamp As String = Format(Now, "yyyyMMddhhmmss")
            If Not IsNothing(Globals.registrationV2) Then
                Call Globals.registrationV2.sendError("TAGS", timeStamp, "1Display", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, info, False)
                Call Globals.registrationV2.sendError("TAGS", timeStamp, "2StopWatch", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, timetaken, False)
                If Globals.windowManager.frmStatusGetTxt() <> "" Then Call Globals.registrationV2.sendError("TAGS", timeStamp, "3Progress", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, Globals.windowManager.frmStatusGetTxt(), False)
                Call Globals.registrationV2.sendError("TAGS", timeStamp, "5ErrMess", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, ex.Message, False)
                Call Globals.registrationV2.sendError("TAGS", timeStamp, "6StackTrace", UCase(Globals.templateStructControl.GetCurrentAlCell()), Err.Number, ex.StackTrace, True)

            End If
            MsgBox(msg, MsgBoxStyle.Critical, Globals.ApplicationName & " V" & Globals.Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))
            ' After the error report the status window is closed, so a failed load does not leave
            ' it open.
            Call Globals.windowManager.frmStatusClose()
        End Try

    End Sub

    ''' <summary>
    ''' Shows the examples window. Tags for the A1 template are loaded first when initialisation
    ''' passes. An exception still shows the window, but a False from InialiseEverything (for
    ''' example, while editing) shows nothing.
    ''' </summary>
    Private Sub ButtonHelp()

        LastErrorPosition = "ButtonHelp  Get Task window"
        Dim meta As String = ""
        LastErrorPosition = "ButtonHelp  Initialisation"
        Try
            If Me.InialiseEverything(Me, Me.ExcelApp) Then
                Dim templateID As String = UCase(Globals.a1SheetSettings.GetTemplateTypeInCellA1())
                meta = Globals.templateStructure.loadTagsFromDB(templateID, False)
                Call Globals.windowManager.showHelpWindow()
            End If
        Catch ex As Exception
            Call Globals.windowManager.showHelpWindow()

        End Try

    End Sub
    ''' <summary>
    ''' Guides the cursor along the template's cursor paths. Every selection change is compared with
    ''' the recorded last position. When the move looks like a single Enter or Tab step from a
    ''' registered stop, the next stop is selected instead. The recorded position is then updated to
    ''' the cell finally chosen.
    ''' </summary>
    Private Sub SelectionChanged()

        ' Button routines inhibit events while they write to the sheet, so guidance stays out of
        ' their way.
        If IsInhibitEvent() Then Exit Sub
        ' ReSharper disable once NotAccessedVariable
        Dim originalCell As String = ""
        Static IgnoreNextEvent As Boolean = False
        Call Globals.excelHelper.ExcelInitialise(Me, Me.ExcelApp)

        ' While the setup window is tracking cell or column movement, the selection is only passed
        ' to it and no guidance takes place.
        If frmSetupTrackCellMovement Or frmSetupTrackColumnMovement Then
            Dim msRange As Excel.Range = CType(Me.ExcelApp.Selection, Excel.Range)
            Call Globals.windowManager.frmSetupRefreshMeWhenCellChanges(msRange)
            Marshal.ReleaseComObject(msRange)
            IgnoreNextEvent = True
            Exit Sub
        End If

        Call Globals.Tools.timer.start()
        Dim lngRangeRef As Excel.Range = CType(Me.ExcelApp.Selection, Excel.Range)
        Call Globals.windowManager.frmSetupRefreshMeWhenCellChanges(lngRangeRef)
        If Globals.windowManager.frmTagsWindowsIsVisible Then
            Call Globals.windowManager.frmTagsWindowsRefreshMeWhenCellChanges(lngRangeRef)


        End If
        ' The address is stored without dollar signs; for example, $C$5 becomes C5.
        Dim thisAddress As String = lngRangeRef.Address(, , Excel.XlReferenceStyle.xlA1).Replace("$", "")

        Globals.message.currentCellPos = thisAddress

        ' Or does not short-circuit, so CheckIfWorkbookHasChanged always runs here. Either way,
        ' IgnoreNextEvent is False after this line.
        If Globals.sheetSettings.CheckIfWorkbookHasChanged() Or IgnoreNextEvent Then IgnoreNextEvent = False
        If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe) Then ' get sheet design and store cell contents and positions

            Dim ActiveColNo As Long = 0, ActiveRowNo As Long = 0 ' get range row and column
            Call Globals.excelHelper.FuncGetColRowFromRange(thisAddress, ActiveRowNo, ActiveColNo)
            originalCell = Globals.excelHelper.FuncGetColumnLetterFromNumber(Globals.LastPositionCol) & Globals.LastPositionRow
            Dim rowMovedBy As Long = ActiveRowNo - Globals.LastPositionRow
            Dim colMovedBy As Long = ActiveColNo - Globals.LastPositionCol
            Dim NewRange As String = ""
            Dim T As Long = Globals.templateStructure.WelneNex_DataStartRow
            If ActiveRowNo < T Then
                ' moving in header
                If rowMovedBy = 1 And colMovedBy = 0 Or rowMovedBy = 0 And colMovedBy = 1 Then
                    ' The path is wrapped in commas so every entry, including the first and last,
                    ' can be matched as a whole; for example, B2,D2,B3 becomes ,B2,D2,B3, and ,B2,
                    ' cannot match inside B22.
                    Call Me.MovementInTransactionHeader("," & Globals.a1SheetSettings.HeaderCursorPath & ",", thisAddress, originalCell, Globals.LastPositionRow, Globals.LastPositionCol, NewRange)
                End If

            Else
                ' in transaction
                If rowMovedBy = 1 Or colMovedBy = 1 Then
                    ' In the data area a move of one row or one column in any combination
                    ' qualifies. The line path holds column letters, not full cell addresses.
                    Call Me.MovementInTransactionLine("," & Globals.a1SheetSettings.LineCursorPath & ",", thisAddress, originalCell, Globals.LastPositionRow, Globals.LastPositionCol, NewRange)
                End If
            End If
            ' Selecting the chosen stop raises another selection change. The recorded position
            ' below is set to that stop, so later moves are measured from it.
            If NewRange <> "" Then
                Call Globals.excelHelper.FuncGetColRowFromRange(NewRange, ActiveRowNo, ActiveColNo)
                thisAddress = NewRange
                Call Globals.excelHelper.ActiveSheetSelectCellRange(NewRange)
            End If
            originalCell = thisAddress
            Globals.LastPositionCol = ActiveColNo
            Globals.LastPositionRow = ActiveRowNo
        End If
        Marshal.ReleaseComObject(lngRangeRef)
    End Sub

    ''' <summary>
    ''' Finds the previous cell (LastPositionRange) among the comma-wrapped header stops. If it is
    ''' not a stop, NewRange stays empty and the user's own move stands. Holding Shift steps back;
    ''' otherwise the text from that stop onward is handed to extractCode to pick the following one.
    ''' </summary>
    Public Sub MovementInTransactionHeader(ByVal HeaderCursorPath As String, ByVal currentCellPos As String, ByVal LastPositionRange As String, ByVal LastPositionRow As Long, ByVal LastPositionCol As Long, ByRef NewRange As String)

        ' The path always carries the two wrapping commas, so a length under 3 means no stops; an
        ' empty path becomes ,, of length 2.
        If Len(HeaderCursorPath) < 3 Then Exit Sub

        ' find first if these cells are registered for a stop
        Dim checkPos As Long = InStr(HeaderCursorPath, "," & LastPositionRange & ",")
        If checkPos > 0 Then
            If My.Computer.Keyboard.ShiftKeyDown Then
                ' move back one
                NewRange = Globals.Tools.Text.extractLastWord(Left(HeaderCursorPath, checkPos - 1), ",", 0)
                ' An empty result means the previous cell was the first stop. The last stop of the
                ' whole path is then taken instead.
                If NewRange = "" Then

                    ' move to end of list of stops
                    NewRange = Globals.Tools.Text.extractCode(HeaderCursorPath, True, ",")
                    NewRange = Globals.Tools.Text.extractLastWord(Left(HeaderCursorPath, Len(HeaderCursorPath) - 1), ",", 0)
                End If
            Else
                ' move next one
                Dim restOfPath As String = Mid(HeaderCursorPath, checkPos + 1)
                Dim nextRef As String = Globals.Tools.Text.extractCode(restOfPath, True, ",")
                nextRef = Globals.Tools.Text.extractCode(restOfPath, False, ",")
                NewRange = nextRef
            End If

        End If

    End Sub
    ''' <summary>
    ''' Same idea as the header version, but the stops are columns and moving past either end of the
    ''' list wraps to another row. The previous column comes from LastPositionCol as a letter, and
    ''' nothing happens unless that column is a stop.
    ''' </summary>
    Public Sub MovementInTransactionLine(ByVal LineCursorPath As String, ByVal currentCellPos As String, ByVal LastPositionRange As String, ByVal LastPositionRow As Long, ByVal LastPositionCol As Long, ByRef NewRange As String)

        If Len(LineCursorPath) < 3 Then Exit Sub

        ' find first if this col is registered for a stop
        Dim colName As String = Globals.excelHelper.FuncGetColumnLetterFromNumber(LastPositionCol)
        Dim checkPos As Long = InStr(LineCursorPath, "," & colName & ",")
        Debug.Print(" in list " & LineCursorPath & " found " & colName)
        ' Whether Enter was pressed decides whether a move that already lands on a stop column is
        ' kept (below).
        Dim Enter As Boolean = Globals.windowManager.IsEnterPressed()
        Dim shift As Boolean = My.Computer.Keyboard.ShiftKeyDown()
        If checkPos > 0 Then
            ' get current column
            Dim CurrentCol As String = Globals.Tools.Text.extractLetters(currentCellPos, 0, 0, 0)
            ' InStr returns a position and Not Enter is -1 or 0, so the bitwise And is non-zero
            ' only when the current column is a stop and Enter was not pressed. In that case the
            ' user's own move is kept.
            If InStr(LineCursorPath, "," & CurrentCol & ",") And Not Enter Then
                Exit Sub
            End If

            If shift Then
                ' move back one col
                Dim PrevColRef As String = Globals.Tools.Text.extractLastWord(Left(LineCursorPath, checkPos - 1), ",", 0)
                Debug.Print("PrevCol$ = " & colName & "     PrevColRef = " & PrevColRef)
                ' Shift on the first stop wraps to the last stop one row up. For example, with
                ' path ,B,D,F, at B7 the target is F6. When that row is above the data start row,
                ' the cursor goes to the last stop of the header path instead.
                If PrevColRef = "" Then
                    ' move to end of list of stops up one line 
                    PrevColRef = Globals.Tools.Text.extractLastWord(Left(LineCursorPath, Len(LineCursorPath) - 1), ",", 0)
                    NewRange = PrevColRef & (LastPositionRow - 1)  ' NOT LastPositionRange as row must increment, only col stays fixed
                    If LastPositionRow - 1 < Globals.templateStructure.WelneNex_DataStartRow Then
                        ' go from start of settingsA1 path to end of header path list
                        Dim headPath As String = Globals.a1SheetSettings.HeaderCursorPath
                        NewRange = Globals.Tools.Text.extractLastWord(headPath, ",", -1)
                        NewRange = Globals.Tools.Text.extractLastWord(headPath, ",", 0)
                    End If
                Else
                    NewRange = PrevColRef & LastPositionRow
                End If

            Else
                ' move next one col
                Dim restOfPath As String = Mid(LineCursorPath, checkPos + 1)
                Dim NextColRef As String = Globals.Tools.Text.extractCode(restOfPath, True, ",")
                NextColRef = Globals.Tools.Text.extractCode(restOfPath, False, ",")
                Debug.Print("NextCol$ = " & restOfPath & "     NextColRef = " & NextColRef)

                ' Moving on from the last stop wraps to the row below; for example, from F7 with
                ' path ,B,D,F, the row becomes 8. Otherwise the next stop column is used on the
                ' same row.
                If NextColRef = "" Then

                    NextColRef = Globals.Tools.Text.extractCode(LineCursorPath, True, ",")
                    NextColRef = Globals.Tools.Text.extractCode(LineCursorPath, True, ",")
                    NewRange = NextColRef & (LastPositionRow + 1)
                Else
                    NewRange = NextColRef & LastPositionRow
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Handles double-clicks. Nothing happens on sheets without a tag row, within 0.1 seconds of
    ''' another serviced event, or while events are inhibited. A double-click on the row just above
    ''' the data start row of a static template sorts the list. Any other row is passed to
    ''' renbeRio.DoDoubleClick together with the event arguments.
    ''' </summary>
    Public Sub DoDoubleClick(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXExcelSheetBeforeEventArgs)
        Dim dataRow As Long = Globals.templateStructure.GetDefaultRowNumberForTags()
        If dataRow = 0 Then Exit Sub
        Dim lts As System.TimeSpan
        lts = Date.Now.Subtract(LookupLastTimeDone)

        Dim stage As String = ""
        If lts.TotalSeconds < 0.1 Then Exit Sub

        LookupLastTimeDone = DateTime.Now

        If Not Globals.IsInhibitEvent() Then
            Dim column As Long = 0, row As Long = 0
            Call Globals.excelHelper.ActiveGetCellAddressRef(row, column)

            If row = (Globals.templateStructure.WelneNex_DataStartRow - 1) Then


                If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe) Then
                    If Globals.templateStructControl.IsStaticTemplate Then


                        ' The sort range runs from column A of the data start row to the sheet's
                        ' last column and last row. For example, with data starting at row 6, a
                        ' double-click on C5 gives r1 A6:<last col><last row> and r2 C5 as the
                        ' sort key.
                        Dim r1 As String = "A" & (Globals.templateStructure.WelneNex_DataStartRow) & ":" & Globals.excelHelper.ActiveSheetGetLastCol(True) & Globals.excelHelper.ActiveSheetGetLastRow
                        Dim r2 As String = Globals.excelHelper.FuncGetColumnLetterFromNumber(column) & row
                        ' Clicking a different header cell always starts ascending, because
                        ' LastDoubleClickRange no longer matches it.
                        If r2 = LastDoubleClickRange Then
                            Call Globals.excelHelper.ActiveSheetSortRange(r1, r2, zExcel.xlSortOrder.xlDescending, "", zExcel.xlSortOrder.xlAscending, "", zExcel.xlSortOrder.xlAscending)
                            LastDoubleClickRange = ""
                        Else
                            Call Globals.excelHelper.ActiveSheetSortRange(r1, r2, zExcel.xlSortOrder.xlAscending, "", zExcel.xlSortOrder.xlAscending, "", zExcel.xlSortOrder.xlAscending)
                            LastDoubleClickRange = r2
                        End If
                    End If
                End If
            Else
                If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe) Then
                    Call Globals.renbeRio.DoDoubleClick(row, column, e)
                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Called when two changes arrive within 0.1 seconds, which is treated as cells being dragged.
    ''' Type 1 is a move from the tag row to a row above it; type 2 is a move from above onto the
    ''' tag row. The payload is type|lastRow|lastCol|row|col; for example, with tag row 4, a change
    ''' at D4 then D2 sends 1|4|4|2|4.
    ''' </summary>
    Public Sub checkForDragDrop(ByVal LastRow As Long, ByVal lastCol As Long, ByVal Row As Long, ByVal Col As Long)
        If LastRow = Globals.templateStructure.WelneNex_TagRow And Row < Globals.templateStructure.WelneNex_TagRow And LastRow <> Row Then
            Call Globals.message.sendCommand("DRAGTAG", "1|" & LastRow & "|" & lastCol & "|" & Row & "|" & Col, "", "", "")
        ElseIf Row = Globals.templateStructure.WelneNex_TagRow And (LastRow < Globals.templateStructure.WelneNex_TagRow Or LastRow < (Globals.templateStructure.WelneNex_TagRow + 1)) And LastRow <> Row Then
            Call Globals.message.sendCommand("DRAGTAG", "2|" & LastRow & "|" & lastCol & "|" & Row & "|" & Col, "", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Entry point for every change on a WelneNex workbook. Changes arriving within 0.1 seconds of
    ''' the last are not looked up; they only feed drag detection. A multi-cell address is treated
    ''' as rows or columns being inserted or deleted. A single cell takes its tag name from the tag
    ''' row and is handed to renbeRio.Dolookup. A True updateStatus then triggers a PASTE
    ''' command.
    ''' </summary>
    Public Sub DoLookup(ByVal sender As Object, ByVal sheet As Object, ByVal range As Object)
        Dim showStatus As Boolean = False
        Dim DoLookuploadFromDBandSaveStatus As Boolean = False
        Try
            Dim lts As System.TimeSpan
            lts = Date.Now.Subtract(LookupLastTimeDone) ' Give up if another event has not been serviced in a very short time
            Dim updateStatus As Boolean = False

            Dim Column, Row As Long
            Column = range.Column
            Row = range.row
            ' For a fast second change, the drag check runs only if a first change was recorded.
            ' Clearing the position afterwards stops a third fast change from being paired again.
            If lts.TotalSeconds < 0.1 Then
                If lastCol > 0 Then
                    checkForDragDrop(LastRow, lastCol, Row, Column)
                End If
                lastCol = 0 : LastRow = 0
                Exit Sub
            End If

            LookupLastTimeDone = DateTime.Now

            lastCol = Column : LastRow = Row

            If Not Globals.IsInhibitEvent() Then

                Dim tagRow As Long = Globals.templateStructure.GetDefaultRowNumberForTags()
                ' Leaving here happens before the job flag is set, so Finally skips doneJob.
                If tagRow = 0 Then Exit Sub ' do nothing

                ' From here on Finally always calls doneJob for the lookup, including on the early
                ' Exit Sub below.
                DoLookuploadFromDBandSaveStatus = True
                Call Globals.Tools.timer.start()

                If InialiseEverything(Me, Me.ExcelApp) Then

                    ' The trailing comma is added before the address is handed to
                    ' processAnInsertInTransactionStructure; a colon means a whole block changed,
                    ' as with an inserted row.
                    Dim rangeAddress As String = range.address & ","
                    If InStr(rangeAddress, ":") > 0 Then
                        ' ROWS/Cols changed IE row/col added or deleted

                        If Globals.templateStructControl.IsTransactionTemplate() Then
                            Call Globals.sheetSettings.processAnInsertInTransactionStructure(rangeAddress)
                        End If
                        Call Globals.templateStructControl.ChgSheetDesignContentsHasChanged()
                    Else
                        ' When A1 setting 35 reads True as a boolean, single-cell lookups are
                        ' skipped.
                        If CBool(Globals.a1SheetSettings.GetSettingA1(35, zA1SheetSettings.a1DataTypes.a1boolean, False)) Then
                            Exit Sub
                        End If
                        Dim tagName$ = Globals.excelHelper.ActiveSheetGetCellTextByRef(tagRow, Column)
                        ' Clearing a tag name on the tag row also removes the cell comment left on
                        ' that cell.
                        If Row = Globals.templateStructure.WelneNex_TagRow Then
                            If tagName$ = "" Then
                                Call Globals.excelHelper.ActiveSheetClearCellCommentRef(Row, Column)
                            End If
                        End If

                        If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe) Then
                            Call Globals.renbeRio.Dolookup(tagName$, Row, Column, updateStatus, showStatus)
                        End If
                    End If
                End If
            End If

            If updateStatus Then
                Call Globals.message.sendCommand("PASTE", "", "", "", "")

            End If
        Catch ex As Exception
            ' Errors are shown only if showStatus is True here. It starts False and is only handed
            ' to Dolookup, so other failures stay silent.
            If showStatus Then Call Globals.templateStructure.displayAndSendError(ex, "DoLOOKUP", Err.Number)

        Finally
            If DoLookuploadFromDBandSaveStatus Then Call Globals.templateStructControl.doneJob(zStructureControl.doneJobTypes.doLookup)

        End Try


    End Sub
    ''' <summary>
    ''' Brings the add-in's ribbon tab to the front, for callers elsewhere in the add-in.
    ''' </summary>
    Public Sub ActivateWelneNexTab()
        Call Me.AdxRibbonTab1.Activate()
    End Sub

    ''' <summary>
    ''' Imports transactions from a file through zfileImport. Without an open sheet it returns
    ''' silently, unlike ButtonImport, which creates one. It uses the import load and done-job
    ''' types. The A1 settings are re-read just before the import so it works from the current sheet
    ''' values.
    ''' </summary>
    Public Sub ImportFile()
        Dim stage As String = ""
        Dim BackupWasNeeded As Boolean = False
        If Not Globals.excelHelper.WorkbookIsASheetOpen() Then Exit Sub
        Call Globals.Tools.timer.start()
        Call Globals.SetInhibitEvent(True)


        Call Globals.setLastPos("ImportFile : Initialisation", "")
        Try


            Call Globals.windowManager.AllHide(True)

            If Me.InialiseEverything(Me, Me.ExcelApp) Then
                Debug.Print("Read Sheet:" & Globals.Tools.timer.getTimeElapsed)
                Call Globals.Tools.timer.start()
                BackupWasNeeded = True

                Call Globals.setLastPos("ButtonImport : Load excel structure", "")
                If Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton) Then
                    Debug.Print("Read Tag done:" & Globals.Tools.timer.getTimeElapsed)
                    Call Globals.Tools.timer.start()
                    LastErrorPosition2 = "ButtonImport stage 1"
                    Call Globals.templateStructure.RowCurrentSetDefaultForImport()
                    Call Globals.templateStructure.warnAboutDeletionReset()
                    Dim thisMultiCode As String = Globals.templateStructControl.GetMultiCompanyCode(0)
                    Call Globals.a1SheetSettings.ReRead()
                    Dim obj As New RenbeRio.zfileImport
                    Call obj.ImportFile()
                    obj = Nothing

                End If
            End If
        Catch ex As Exception

            ' Failures are reported under the FileIMPORT label and the status window is closed;
            ' doneJob and re-enabling events still run in Finally.
            Call Globals.templateStructure.displayAndSendError(ex, "FileIMPORT", Err.Number)

            Call Globals.windowManager.frmStatusClose()
        Finally

            Call Globals.templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)

            Call Globals.SetInhibitEvent(False)
            Call Globals.windowManager.AllHide(False)
        End Try

    End Sub

End Class
