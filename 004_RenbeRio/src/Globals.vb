Module Globals


    Public DebugOpen As Boolean = False
    Public importfileBAThasBeenRun As Boolean = False

    ''' <summary>
    ''' These helper objects are built once, when the module is first used, and live for the whole
    ''' session; every caller shares the same instance, so any state one part of the add-in leaves
    ''' in them is seen by all the others.
    ''' </summary>
    Public renbeRio As New RenbeRioClass
    Public xeroOnLine As New TelviVex.xeroOnLineClass
    Public qboOnLine As New TelviVex.qboOnLineClass
    Public xeroLookup As New xeroLookupClass
    Public installation As New zInstallation
    Public message As New zprocessMessage

    Public Tools As New zzStuff
    Public excelHelper As New zExcel
    Public settings As New zSettings
    Public transHeaderMappings As New zHeaderMappings
    Public sheetSettings As New zSheetSettings
    Public templateStructure As New zTemplateStructure
    Public registration As New zRegistrationTop
    Public Lookup As New zLookup
    ''' <summary>
    ''' Unlike the helpers around it, this one starts as Nothing, so it must be assigned before any
    ''' member is called on it.
    ''' </summary>
    Public xeroReceiptsMatcher As xeroReceiptsMatcherClass = Nothing
    Public multiPost As New zMultiPost
    Public a1SheetSettings As New zA1SheetSettings
    Public updateCellsAfterLookup As New zUpdateCellsAfterLookup
    Public templateStructControl As New zStructureControl
    Public postFeedBackHelper As New zPostFeedBackHelper
    Public windowManager As New zWindowManager

    Private taskPane As frmTagsWindow

    ''' <summary>
    ''' Also Nothing until assigned elsewhere, so callers need a check or a prior assignment.
    ''' </summary>
    Public registrationV2 As zRegistrationV2


    Public ApplicationName As String

    Public Const showTransactionFunctions As Boolean = False

    Public LastErrorPosition As String
    Public LastErrorPosition2 As String
    Public ApplicationVersion As String


    ''' <summary>
    ''' Commas are removed as thousands separators before Val reads the leading number, with a
    ''' period as the decimal point; for example "1,234.50" becomes "1234.50" and gives 1234.5,
    ''' "12abc" gives 12, text with no leading digits gives 0, and Nothing gives 0.
    ''' </summary>
    Public Function ConvertStringToDouble(t As String) As Double
        If Not IsNothing(t) Then
            Return Val(t.Replace(",", ""))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' This flag is private and starts False, so it can be changed only through SetInhibitEvent and
    ''' read only through IsInhibitEvent.
    ''' </summary>
    Private LookupInhibitEvent As Boolean = False

    Public Sub SetInhibitEvent(state As Boolean)
        LookupInhibitEvent = state
    End Sub
    Public Function IsInhibitEvent() As Boolean
        Return LookupInhibitEvent
    End Function

    ''' <summary>
    ''' Each argument follows the same rule: an empty string leaves the stored position unchanged,
    ''' "X" clears it to empty, and any other text replaces it. Because L2 defaults to "",
    ''' setLastPos("X") clears only LastErrorPosition and keeps LastErrorPosition2.
    ''' </summary>
    Public Sub setLastPos(l1 As String, Optional L2 As String = "")
        If l1 <> "" Then
            If l1 <> "X" Then
                LastErrorPosition = l1
            Else
                LastErrorPosition = ""
            End If
        End If
        If L2 <> "" Then
            If L2 <> "X" Then
                LastErrorPosition2 = L2
            Else
                LastErrorPosition2 = ""
            End If
        End If
    End Sub

    Public LastPositionCol As Long = 0
    Public LastPositionRow As Long = 0

    Public DumpLogFile = "D:\dump\FieldsOut.txt"

    ''' <summary>
    ''' The log path is held in a Static variable, so it is built from the user's documents folder
    ''' on the first call and then reused. The message, up to ten extra values and the size limit
    ''' are passed straight to the shared log helper. With On Error Resume Next, any failure is
    ''' skipped and the sub simply returns.
    ''' </summary>
    Public Sub debugLogToAddinExpressFolder(Message As String, Optional AccountID As String = "", Optional AccountID2 As String = "", Optional AccountID3 As String = "", Optional AccountID4 As String = "", Optional AccountID5 As String = "", Optional AccountID6 As String = "", Optional AccountID7 As String = "", Optional AccountID8 As String = "", Optional AccountID9 As String = "", Optional AccountID10 As String = "", Optional MaxFileSize As Long = 1024000)
        On Error Resume Next
        Static LogFilename As String = ""
        If LogFilename = "" Then LogFilename = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Add-in Express\RenbeRio update.log"
        Tools.logs.LogToActualFile(LogFilename, Message, AccountID, AccountID2, AccountID3, AccountID4, AccountID5, AccountID6, AccountID7, AccountID8, AccountID9, AccountID10, MaxFileSize)
    End Sub

    Public tagWindowCtrlIsDown As Boolean = False
    Public tagWindowgotctrlIsDown As Boolean = False

    Public zServer_SettingsErrorShownForTypeCode = ""

    Public frmSetupTrackCellMovement As Boolean = False
    Public frmSetupTrackColumnMovement As Boolean = False


    ''' <summary>
    ''' When t is Nothing, NullValue is returned; otherwise t goes through an implicit conversion to
    ''' String, so NullToBlank(5) gives "5". If that conversion throws, as it does for DBNull, which
    ''' is not Nothing, the error is skipped and the function returns its default, Nothing.
    ''' </summary>
    Public Function NullToBlank(t As Object, Optional NullValue As String = "") As String
        On Error Resume Next
        If IsNothing(t) Then Return NullValue
        Return t
    End Function

    ''' <summary>
    ''' This works the same way as NullToBlank, but converts to Double, so NullToZero("3.5") gives
    ''' 3.5; a value that cannot convert, such as "abc", falls through to the Double default, 0.
    ''' </summary>
    Public Function NullToZero(t As Object, Optional NullValue As Double = 0) As Double
        On Error Resume Next
        If IsNothing(t) Then Return NullValue
        Return t
    End Function

    Public Const leaveReviewURL As String = "https://apps.xero.com/app/welnenex-for-xl"
    Public Const SupportSendEMailAlsoTO = "support@vendor.example"
    Public Const FromEmail = "admin@vendor.example"
    Public Const SMTPServer = "localhost"

    Public runningOnDevMachine As Boolean = False
    Public noDemoFlag As Boolean = False

    Public excelRunSlow As Boolean = False

    Public Const EVAL_COUNT = 5

    ''' <summary>
    ''' This pattern gives a two-digit day, an abbreviated month name taken from the current
    ''' culture, and a four-digit year.
    ''' </summary>
    Public Const formatDate As String = "dd MMM yyyy"

    Public SageCompileVersion As Long = 0
    Public regUseLocalServer As Boolean = False
    Public regByPass As Boolean = False
    Public shownMessageAboutPrintTags As Boolean = False

    ''' <summary>
    ''' These status strings are all different, but CELL_ERROR_CANNOT_FIND starts with the text of
    ''' CELL_POSTED_ERROR followed by a colon, so a prefix test for CELL_POSTED_ERROR would match
    ''' both.
    ''' </summary>
    Public Const CELL_POSTED As String = "POSTED"
    Public Const CELL_UPDATED As String = "UPDATED"
    Public Const CELL_POSTED_ERROR As String = "ERROR"

    Public Const CELL_POSTED_WARNING As String = "WARNING_POSTED"
    Public Const CELL_UPDATED_WARNING As String = "WARNING_UPDATED"

    Public Const CELL_DELETE_DELETED As String = "DELETED"
    Public Const CELL_DELETE_CANNOT_DELETE As String = "DELETE_NOTALLOWED"
    Public Const CELL_DELETE_CANNOT_FIND As String = "DELETE_CANNOT_FIND"
    Public Const CELL_ERROR_CANNOT_FIND As String = "ERROR:CANNOT_FIND"
    Public Const Setup_file As String = "WelneNexSetup.msi"
    Public Const UserCountFilename As String = "sageedi23.dll"

    ''' <summary>
    ''' The text holds HTML line breaks and bold tags, so it has to be shown on a surface that
    ''' renders HTML. StaticDisclaimer repeats its middle sentence without the surrounding breaks.
    ''' </summary>
    Public Const Disclaimer As String = "<br><b><strong>WARNING:</strong></b> To ensure efficiency, WelneNex creates a large batch of updates to send to Xero.  If an error is reported, in the batch by Xero, WelneNex will mark failed lines.<br><br>" & _
                                        "Be careful not to reimport all the batch again, thinking the rest have not been imported, else will result in a large number of unwanted duplicates.<br>" & _
                                        "<b><strong>Please note:</strong></b> Every effort has been made to make sure this software posts the correct data, but due to it’s complexity and combination of uses, please verify the imported transactions for your specific use.<br>" & _
                                        "<b>Also, Xero being an online accounting system, it may take a few seconds for the new data to appear on the ledgers.</b>"

    Public Const StaticDisclaimer As String = "<b><strong>Please note:</strong></b> Every effort has been made to make sure this software posts the correct data, but due to it’s complexity and combination of uses, please verify the imported transactions for your specific use."

    Public Const NoClearChar As String = "!"

    Public PostingTypeToUsage As String = ""


    Public refreshLicenseOnNextImport As Integer = 0
    ''' <summary>
    ''' The list starts empty and is untyped, so any kind of object can be added and callers must
    ''' cast what they read back.
    ''' </summary>
    Public dontShowAgainList As New ArrayList


    Public SW_PostAllSilently As Boolean = False
End Module
