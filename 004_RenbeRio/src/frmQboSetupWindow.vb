Imports System.ComponentModel
Imports Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmQboSetupWindow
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
    ''' Each row's SubItems line up with this view's columns by position in its Columns collection,
    ''' not by the CompCode, CompName and Path field names. The first sub-item is the row's own
    ''' Text, and later ones follow column order. These column headers are shown only when View is
    ''' Details.
    ''' </summary>
    Friend WithEvents CompanyListView As System.Windows.Forms.ListView
    Friend WithEvents CompCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents CompName As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Inside this class the bare name Path means this ColumnHeader, because a class member takes
    ''' precedence over a type from an imported namespace. The file-path helper therefore has to be
    ''' written as System.IO.Path here.
    ''' </summary>
    Friend WithEvents Path As System.Windows.Forms.ColumnHeader

    ''' <summary>
    ''' This per-window Boolean starts False each time a new window is created, and its meaning
    ''' comes entirely from the methods that assign and test it.
    ''' </summary>
    Private SaveFlg As Boolean

    ''' <summary>
    ''' Like every Boolean field, FirstTime starts False despite its name. Any code that relies on
    ''' it being True on a first pass must set it explicitly before that pass.
    ''' </summary>
    Private FirstTime As Boolean

    ''' <summary>
    ''' DontSave starts False for each new window and keeps its value for the window's lifetime. A
    ''' True set in one method still applies to every later method on the same instance until
    ''' something resets it.
    ''' </summary>
    Private DontSave As Boolean

    ''' <summary>
    ''' This field is typed Object rather than Boolean, so it starts as Nothing and any test of it
    ''' needs a run-time conversion. Nothing converts to False, while a value that cannot convert to
    ''' Boolean throws InvalidCastException at the point it is tested.
    ''' </summary>
    Private multiPostNeedsValidation As Object

    ''' <summary>
    ''' This 64-bit Long starts at 0. Excel numbers worksheet columns from 1, so 0 is never a real
    ''' column, and an Integer column number such as Range.Column widens into this field without
    ''' loss.
    ''' </summary>
    Private RightMostCol As Long

    ''' <summary>
    ''' This field holds a switchTab value for this window instance only. It starts at that type's
    ''' default and keeps whatever was last assigned for as long as the window exists.
    ''' </summary>
    Private switchTabVisible As switchTab
End Class
