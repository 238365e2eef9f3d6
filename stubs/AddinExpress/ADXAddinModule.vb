' Stands in for Add-in Express's add-in module and Excel application events (AddinExpress.MSO).
' Nothing here talks to Office: a host program plays Excel's part. It sets HostApplication, calls
' RaiseAddinStartupComplete, and raises the Excel events through the module's ADXExcelAppEvents
' component, which it finds among GetContainer().Components like every other component.
Namespace AddinExpress.MSO
    Public Enum ADXOfficeHostApp
        Excel = 1
    End Enum

    Public Class ADXAddinModule
        Inherits System.ComponentModel.Component

        Private Shared current As ADXAddinModule

        Public Sub New()
            current = Me
        End Sub

        ''' <summary>The module created last.</summary>
        Public Shared ReadOnly Property CurrentInstance As ADXAddinModule
            Get
                Return current
            End Get
        End Property

        ''' <summary>The host's Application object; set by the host before start-up.</summary>
        Public Property HostApplication As Object
        Public Property AddinName As String
        Public Property SupportedApps As ADXOfficeHostApp

        Public Event AddinStartupComplete(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub RaiseAddinStartupComplete()
            RaiseEvent AddinStartupComplete(Me, EventArgs.Empty)
        End Sub

        Public Overridable Function GetContainer() As System.ComponentModel.IContainer
            Return Nothing
        End Function

        ''' <summary>No Office command bars exist here, so there is nothing to remove.</summary>
        Public Overridable Sub UninstallControls()
        End Sub

        ''' <summary>There is no Office to register the add-in with.</summary>
        Public Shared Sub ADXRegister(ByVal t As Type)
        End Sub

        Public Shared Sub ADXUnregister(ByVal t As Type)
        End Sub
    End Class

    ''' <summary>Excel's application events, raised by the host through the Raise... methods.</summary>
    Public Class ADXExcelAppEvents
        Inherits System.ComponentModel.Component

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Event WorkbookOpen(ByVal sender As Object, ByVal hostObj As Object)
        Public Event WorkbookActivate(ByVal sender As Object, ByVal hostObj As Object)
        Public Event SheetActivate(ByVal sender As Object, ByVal hostObj As Object)
        Public Event SheetDeactivate(ByVal sender As Object, ByVal hostObj As Object)
        Public Event SheetChange(ByVal sender As Object, ByVal sheet As Object, ByVal range As Object)
        Public Event SheetSelectionChange(ByVal sender As Object, ByVal sheet As Object, ByVal range As Object)
        Public Event SheetBeforeDoubleClick(ByVal sender As Object, ByVal e As ADXExcelSheetBeforeEventArgs)

        Public Sub RaiseWorkbookOpen(ByVal workbook As Object)
            RaiseEvent WorkbookOpen(Me, workbook)
        End Sub

        Public Sub RaiseWorkbookActivate(ByVal workbook As Object)
            RaiseEvent WorkbookActivate(Me, workbook)
        End Sub

        Public Sub RaiseSheetActivate(ByVal sheet As Object)
            RaiseEvent SheetActivate(Me, sheet)
        End Sub

        Public Sub RaiseSheetDeactivate(ByVal sheet As Object)
            RaiseEvent SheetDeactivate(Me, sheet)
        End Sub

        Public Sub RaiseSheetChange(ByVal sheet As Object, ByVal range As Object)
            RaiseEvent SheetChange(Me, sheet, range)
        End Sub

        Public Sub RaiseSheetSelectionChange(ByVal sheet As Object, ByVal range As Object)
            RaiseEvent SheetSelectionChange(Me, sheet, range)
        End Sub

        ''' <summary>Returns True when a handler cancelled Excel's own double-click action.</summary>
        Public Function RaiseSheetBeforeDoubleClick(ByVal sheet As Object, ByVal range As Object) As Boolean
            Dim e As New ADXExcelSheetBeforeEventArgs(sheet, range)
            RaiseEvent SheetBeforeDoubleClick(Me, e)
            Return e.Cancel
        End Function
    End Class

    Public Class ADXExcelSheetBeforeEventArgs
        Inherits EventArgs

        Public ReadOnly Property Sheet As Object
        Public ReadOnly Property Range As Object
        ''' <summary>Set by a handler to stop Excel's own action (cell editing on a double-click).</summary>
        Public Property Cancel As Boolean

        Public Sub New(ByVal sheet As Object, ByVal range As Object)
            Me.Sheet = sheet
            Me.Range = range
        End Sub
    End Class
End Namespace
