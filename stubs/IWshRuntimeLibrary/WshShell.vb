' Stands in for the Windows Script Host object model (IWshRuntimeLibrary, the WSH COM interop) used to
' create Start-menu shortcuts. Save writes the shortcut's settings as a small text file at its path.
Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(PathLink As String) As IWshShortcut
            Return New IWshShortcut With {.FullName = PathLink}
        End Function
    End Class

    Public Class IWshShortcut
        Public FullName As String = ""
        Public TargetPath As String = ""
        Public Arguments As String = ""
        Public Description As String = ""
        Public WindowStyle As Integer = 1

        Public Sub Save()
            System.IO.File.WriteAllText(FullName, "TargetPath=" & TargetPath & vbCrLf & "Arguments=" & Arguments & vbCrLf &
                                        "Description=" & Description & vbCrLf & "WindowStyle=" & WindowStyle & vbCrLf)
        End Sub
    End Class

End Namespace
