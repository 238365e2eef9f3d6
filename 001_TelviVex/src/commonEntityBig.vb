Public Class commonEntityBig

    Friend jsonEndPoint As String = ""

    Enum custSuppSearchTypes
        id = 1 : code = 2 : shortname = 3
    End Enum
    Enum stockSearchTypes
        id = 1 : code = 2
    End Enum

    Friend objName As String = ""
    Friend Search_Col1_width As Long = 1000
    Friend Search_Col2_width As Long = 7000
    Friend Search_Col3_width As Long = 1000


    ''' <summary>
    ''' Empty in this base and, unlike commonEntity, there are no record dictionaries here to clear,
    ''' so a reset does nothing unless an override adds it.
    ''' </summary>
    Public Overridable Sub ResetAllCache()

    End Sub

End Class
