' Stands in for Excel loading the add-in: it does Excel's part and no more. It starts the Excel
' stand-in, creates AddinModule as Add-in Express would, raises the start-up and workbook events,
' clicks the ribbon buttons named on the command line one by one while the Windows Forms message loop
' runs (the add-in's deferred commands run on its own timers), then saves the workbook and quits.
'   ExcelHost <workbook file> [button ...]     a button is a ribbon button's Caption or Id, e.g. Tags,
'                                              or a cell address, e.g. C10: the user selects that cell
' A workbook file that does not exist yet starts as a new workbook and is saved under that name.
Imports AddinExpress.MSO

Module ExcelHost
    ''' <summary>Time between two clicks, in which the add-in's timers and windows run.</summary>
    Private Const PauseMs As Integer = 3000

    Private book As Excel.Workbook
    Private addin As RenbeRio.AddinModule
    Private events As ADXExcelAppEvents
    Private ReadOnly buttons As New Queue(Of String)
    Private WithEvents clicker As New System.Windows.Forms.Timer With {.Interval = PauseMs}
    Private WithEvents enabler As New System.Windows.Forms.Timer With {.Interval = 200}

    <STAThread>
    Sub Main(ByVal args As String())
        If args.Length = 0 Then
            Console.WriteLine("Usage: ExcelHost <workbook file> [button Caption or Id ...]")
            Environment.Exit(2)
        End If
        Dim path As String = System.IO.Path.GetFullPath(args(0))
        For Each name As String In args.Skip(1)
            buttons.Enqueue(name)
        Next
        ' Add-in Express reports an add-in's unhandled exceptions instead of letting Excel fall over.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(s, e) Console.WriteLine("Add-in error: " & e.Exception.ToString())

        ' Excel starts, loads its add-ins, then opens the workbook it was started with.
        Dim app As New Excel.Application
        addin = New RenbeRio.AddinModule()
        addin.HostApplication = app
        Console.WriteLine("AddinStartupComplete")
        addin.RaiseAddinStartupComplete()

        If System.IO.File.Exists(path) Then
            book = app.Workbooks.Open(path)
        Else
            book = app.Workbooks.Add()
        End If
        events = addin.GetContainer().Components.OfType(Of ADXExcelAppEvents)().First()
        Console.WriteLine("WorkbookOpen, WorkbookActivate, SheetActivate: " & book.Name)
        events.RaiseWorkbookOpen(book)
        events.RaiseWorkbookActivate(book)
        events.RaiseSheetActivate(book.ActiveSheet)

        clicker.Start()
        enabler.Start()
        Application.Run()

        book.SaveAs(path)
        Console.WriteLine("Saved " & path)
        app.Quit()
        ' The add-in's background threads (licence warm-up, cache writes) end with Excel.
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Windows enables the windows a dialog disabled however the dialog ends; Mono's ShowDialog does so only when it ends
    ''' with a DialogResult, and the add-in's dialogs end by hiding. So, as Windows would, once no enabled dialog of this
    ''' thread shows, the dialog the ended one covered is enabled again, or, with none left, every window (a message box of
    ''' another thread too, on its own thread).
    ''' </summary>
    Private Sub enabler_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles enabler.Tick
        Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        Dim dialogs As List(Of Form) = forms.Where(Function(f) f.Visible AndAlso f.Modal AndAlso Not f.InvokeRequired).ToList()
        If dialogs.Any(Function(f) f.Enabled) Then Return
        For Each f As Form In If(dialogs.Count > 0, {dialogs.Last()}, forms.Where(Function(x) Not x.Enabled).ToArray())
            f.BeginInvoke(New MethodInvoker(Sub() f.Enabled = True))
        Next
    End Sub

    ''' <summary>Clicks the next named button; once none is left, ends the message loop.</summary>
    Private Sub clicker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles clicker.Tick
        ' Like a user, the next click (or the save) waits until the add-in's windows, other than the Tags pane, are closed, and
        ' its dialogs on this thread too (a window it hides behind one, e.g. setup behind the company picker, comes back after).
        If Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Visible AndAlso (Not f.Modal OrElse Not f.InvokeRequired) AndAlso Not TypeOf f Is RenbeRio.frmTagsWindow) Then Return
        ' Stopped while a click runs, so a dialog it opens (and its own message loop) is not clicked past.
        clicker.Stop()
        If buttons.Count = 0 Then
            Application.ExitThread()
            Return
        End If
        Dim name As String = buttons.Dequeue()
        Dim button As ADXRibbonButton = addin.GetContainer().Components.OfType(Of ADXRibbonButton)().FirstOrDefault(
            Function(b) String.Equals(b.Caption, name, StringComparison.OrdinalIgnoreCase) OrElse b.Id = name)
        If System.Text.RegularExpressions.Regex.IsMatch(name, "^[A-Z]{1,3}[0-9]+$") Then
            ' A cell address: the user clicks that cell, and Excel reports the new selection.
            Dim cell As Excel.Range = CType(book.ActiveSheet, Excel.Worksheet).Range(name)
            cell.Select()
            Console.WriteLine("Select " & name)
            events.RaiseSheetSelectionChange(book.ActiveSheet, cell)
        ElseIf button Is Nothing Then
            Console.WriteLine("No ribbon button " & name)
        ElseIf Not button.Visible Then
            Console.WriteLine("Ribbon button " & name & " is hidden")
        Else
            Console.WriteLine("Click " & button.Caption)
            button.PerformClick()
            Console.WriteLine("Done " & button.Caption)
        End If
        clicker.Start()
    End Sub
End Module
