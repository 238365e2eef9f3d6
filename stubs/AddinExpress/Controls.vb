' Stands in for Add-in Express's ribbon and command bar components (AddinExpress.MSO). They only
' hold what the designer code sets; no Office ribbon or toolbar is built. A host clicks a button
' through PerformClick, which raises the button's event as a click in Excel would.
Namespace AddinExpress.MSO
    Public Enum ADXRibbons
        ExcelWorkbook = 524288
    End Enum

    Public Enum ADXRibbonXControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

    ''' <summary>Office's own button styles.</summary>
    Public Enum ADXMsoButtonStyle
        ADXMsoButtonIconAndCaption = 3
        ADXMsoButtonIconAndWrapCaption = 7
    End Enum

    ''' <summary>The ribbon control that was clicked, as handed to OnClick.</summary>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Public Class ADXRibbonTab
        Inherits System.ComponentModel.Component

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Caption As String
        Public Property Id As String
        Public Property Ribbons As ADXRibbons
        Public ReadOnly Property Controls As New List(Of System.ComponentModel.Component)
        ''' <summary>True once the tab has been brought to the front.</summary>
        Public Property Active As Boolean

        Public Sub Activate()
            Active = True
        End Sub
    End Class

    Public Class ADXRibbonGroup
        Inherits System.ComponentModel.Component

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Caption As String
        Public Property Id As String
        Public Property Ribbons As ADXRibbons
        Public Property Image As Integer = -1
        Public Property ImageList As System.Windows.Forms.ImageList
        Public Property ImageTransparentColor As System.Drawing.Color
        Public ReadOnly Property Controls As New List(Of System.ComponentModel.Component)
    End Class

    Public Class ADXRibbonButton
        Inherits System.ComponentModel.Component
        Implements IRibbonControl

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Caption As String
        Public Property Id As String Implements IRibbonControl.Id
        Public Property Ribbons As ADXRibbons
        Public Property Image As Integer = -1
        Public Property ImageList As System.Windows.Forms.ImageList
        Public Property ImageTransparentColor As System.Drawing.Color
        Public Property Size As ADXRibbonXControlSize
        Public Property Visible As Boolean = True

        Public Event OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean)

        Public Sub PerformClick()
            ' Passes the button itself as the clicked control and pressed always False, since this
            ' stub keeps no toggle state, unlike Add-in Express, whose ribbon buttons can be
            ' toggle buttons with a pressed state.
            RaiseEvent OnClick(Me, Me, False)
        End Sub
    End Class

    Public Class ADXCommandBar
        Inherits System.ComponentModel.Component

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property CommandBarName As String
        Public Property CommandBarTag As String
        Public Property SupportedApps As ADXOfficeHostApp
        Public Property UpdateCounter As Integer
        Public ReadOnly Property Controls As New List(Of System.ComponentModel.Component)
    End Class

    Public Class ADXCommandBarButton
        Inherits System.ComponentModel.Component

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Caption As String
        Public Property ControlTag As String
        Public Property Image As Integer = -1
        Public Property ImageList As System.Windows.Forms.ImageList
        Public Property ImageTransparentColor As System.Drawing.Color
        Public Property Style As ADXMsoButtonStyle
        Public Property UpdateCounter As Integer
        Public Property Visible As Boolean = True
        ''' <summary>The Office button underneath; there is none here.</summary>
        Public ReadOnly Property ControlObj As Object

        Public Event Click(ByVal sender As Object)

        Public Sub PerformClick()
            RaiseEvent Click(Me)
        End Sub
    End Class
End Namespace
