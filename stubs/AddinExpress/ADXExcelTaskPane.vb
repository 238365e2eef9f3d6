' Stands in for Add-in Express's Excel task pane (AddinExpress.XL): a plain form that raises
' ADXBeforeTaskPaneShow each time it is about to be shown; a handler that sets Visible = False
' keeps it hidden.
Namespace AddinExpress.XL
    Public Class ADXBeforeTaskPaneShowEventArgs
        Inherits EventArgs
    End Class

    Public Class ADXExcelTaskPane
        Inherits System.Windows.Forms.Form

        Public Event ADXBeforeTaskPaneShow(ByVal sender As Object, ByVal e As ADXBeforeTaskPaneShowEventArgs)

        Private showing As Boolean
        Private hiddenWhileShowing As Boolean

        ''' <summary>Set to False from an ADXBeforeTaskPaneShow handler, it stops that show.</summary>
        Public Shadows Property Visible As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                If showing AndAlso Not value Then
                    hiddenWhileShowing = True
                Else
                    MyBase.Visible = value
                End If
            End Set
        End Property

        Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
            If value AndAlso Not showing Then
                showing = True
                hiddenWhileShowing = False
                RaiseEvent ADXBeforeTaskPaneShow(Me, New ADXBeforeTaskPaneShowEventArgs())
                showing = False
                If hiddenWhileShowing Then Return
            End If
            MyBase.SetVisibleCore(value)
        End Sub
    End Class
End Namespace
