' Stands in for the Sage 50 Data Objects engines (SageDataObject270 ... SageDataObject330 SDOEngine COM
' interop). No accounts package is installed here, so the company list of any settings folder is empty.
Namespace SageDataObject

    Public Class SDOEngine
        Public ReadOnly Workspaces As New Workspaces

        Public Function GetCompanies(SettingsFolder As Object) As Companies
            Return New Companies
        End Function
    End Class

    Public Class Workspaces
        Public Function Add(Name As Object) As Workspace
            Return New Workspace
        End Function
    End Class

    Public Class Workspace
        Public Sub Disconnect()
        End Sub
    End Class

    ' The companies found in a settings folder: none, as no accounts package is installed.
    Public Class Companies
        Public ReadOnly Count As Integer = 0

        Public Function MoveFirst() As Object
            Return Nothing
        End Function

        Public Function MoveNext() As Object
            Return Nothing
        End Function
    End Class

End Namespace

Namespace SageDataObject270
    Public Class SDOEngine
        Inherits SageDataObject.SDOEngine
    End Class
End Namespace
Namespace SageDataObject280
    Public Class SDOEngine
        Inherits SageDataObject.SDOEngine
    End Class
End Namespace
Namespace SageDataObject290
    Public Class SDOEngine
        Inherits SageDataObject.SDOEngine
    End Class
End Namespace
Namespace SageDataObject300
    Public Class SDOEngine
        Inherits SageDataObject.SDOEngine
    End Class
End Namespace
Namespace SageDataObject310
    Public Class SDOEngine
        Inherits SageDataObject.SDOEngine
    End Class
End Namespace
Namespace SageDataObject320
    Public Class SDOEngine
        Inherits SageDataObject.SDOEngine
    End Class
End Namespace
Namespace SageDataObject330
    Public Class SDOEngine
        Inherits SageDataObject.SDOEngine
    End Class
End Namespace
