Imports AddinExpress.XL
Imports Microsoft.Win32
Imports AddinExpress.MSO
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing.Design

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmXeroSetupWindow
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox21 As System.Windows.Forms.GroupBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxContactUpdate As System.Windows.Forms.ComboBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxClearTrans As System.Windows.Forms.CheckBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Button27 As System.Windows.Forms.Button
    Friend WithEvents Button28 As System.Windows.Forms.Button
    Friend WithEvents Button30 As System.Windows.Forms.Button
    Friend WithEvents Button31 As System.Windows.Forms.Button
    Friend WithEvents Button32 As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents CheckForUpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label17 As System.Windows.Forms.Label
    ''' <summary>
    ''' CompanyListView shows rows whose columns are the three ColumnHeader fields below. A row's
    ''' text for each column sits in ListViewItem.SubItems at that column's index, so CompCode is
    ''' index 0 only if it is the first column added.
    ''' </summary>
    Friend WithEvents CompanyListView As System.Windows.Forms.ListView
    Friend WithEvents CompCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents CompName As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Because System.IO is imported, the unqualified name Path inside this class resolves to this
    ''' ColumnHeader field, not to System.IO.Path. File-path helpers used in this form must be
    ''' written as IO.Path or System.IO.Path.
    ''' </summary>
    Friend WithEvents Path As System.Windows.Forms.ColumnHeader

    ''' <summary>
    ''' SaveFlg, FirstTime and DontSave are class-level Dim fields, so they are Private to this form
    ''' and start as False for every new instance of it.
    ''' </summary>
    Dim SaveFlg As Boolean
    Dim FirstTime As Boolean
    Dim DontSave As Boolean
    ''' <summary>
    ''' multiPostNeedsValidation has no As clause, so it is typed Object and starts as Nothing. A
    ''' test such as If multiPostNeedsValidation Then converts an unassigned Nothing to False, while
    ''' a stored non-Boolean value is converted at run time and can throw if it has no Boolean
    ''' meaning.
    ''' </summary>
    Dim multiPostNeedsValidation

#Region "Routines"


#Region "MultiPost Routines"

    ''' <summary>
    ''' RightMostCol is a class field even though it sits inside the MultiPost region. Regions only
    ''' fold the editor view, so every member of the form shares this value. As a Long it starts at
    ''' 0.
    ''' </summary>
    Dim RightMostCol As Long

#End Region
#End Region

    ''' <summary>
    ''' switchTabVisible starts as NOM, the switchTab member that holds 0.
    ''' </summary>
    Private switchTabVisible As switchTab
End Class
