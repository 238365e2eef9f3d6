<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSimplyPostcode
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSimplyPostcode))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.InpPostcode = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.LinkTOBuyMore = New System.Windows.Forms.LinkLabel()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(137, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(58, 23)
        Me.Button1.TabIndex = 17
        Me.Button1.Text = "Search"
        '
        'InpPostcode
        '
        Me.InpPostcode.Location = New System.Drawing.Point(67, 10)
        Me.InpPostcode.Name = "InpPostcode"
        Me.InpPostcode.Size = New System.Drawing.Size(64, 20)
        Me.InpPostcode.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 23)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Postcode:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(81, 297)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(224, 23)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "Double click on Address to get full details"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(440, 292)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(58, 23)
        Me.Button2.TabIndex = 20
        Me.Button2.Text = "Cancel"
        '
        'LinkTOBuyMore
        '
        Me.LinkTOBuyMore.Location = New System.Drawing.Point(29, 311)
        Me.LinkTOBuyMore.Name = "LinkTOBuyMore"
        Me.LinkTOBuyMore.Size = New System.Drawing.Size(301, 18)
        Me.LinkTOBuyMore.TabIndex = 21
        Me.LinkTOBuyMore.TabStop = True
        Me.LinkTOBuyMore.Text = "Buy Postcode Search Credits"
        Me.LinkTOBuyMore.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.LinkTOBuyMore.Visible = False
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(11, 36)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(353, 251)
        Me.ListBox1.TabIndex = 1
        '
        'frmSimplyPostcode
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(376, 330)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.LinkTOBuyMore)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.InpPostcode)
        Me.Controls.Add(Me.Label3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSimplyPostcode"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Button1 As Button
    Friend WithEvents InpPostcode As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents LinkTOBuyMore As LinkLabel
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents Timer1 As Timer
End Class
