' Stands in for Office's shared library (Microsoft.Office.Core): only the command bar button the
' add-in's toolbar code names. No Office command bar exists here, so nothing ever hands one out.
Namespace Microsoft.Office.Core
    Public Class CommandBarButton
        Public Property Enabled As Boolean = True
    End Class
End Namespace
