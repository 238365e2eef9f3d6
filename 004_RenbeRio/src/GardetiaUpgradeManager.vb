Imports System.IO

''' <summary>
''' Prepares and launches the external upgrade manager that sits in the add-in's working folder.
''' </summary>
Public Class GardetiaUpgradeManager
    ''' <summary>
    ''' Each .lck file replaces the .exe of the same name: the old exe is deleted, then the lock
    ''' file is renamed to it. A file that fails is skipped; the result is True if any rename
    ''' succeeded and False if the folder is missing.
    ''' </summary>
    Public Function CheckIfGardetiaUpgradeManagerNeedsUpgrading(ByVal folder As String) As Boolean
        If Not IO.Directory.Exists(folder) Then Return False
        Dim started As Boolean = False
        For Each lockFile As String In IO.Directory.GetFiles(folder, "*.lck")
            Dim exeFile As String = lockFile.Substring(0, lockFile.Length - 4) & ".exe"
            Try
                If IO.File.Exists(exeFile) Then
                    IO.File.Delete(exeFile)
                End If
                IO.File.Move(lockFile, exeFile)
                started = True
            Catch ex As Exception

            End Try
        Next

        Return started
    End Function
    ''' <summary>
    ''' Starts GardetiaUpgradeManager.exe through the shell, with the folder as its working
    ''' directory, and returns False if the exe is missing or cannot be started.
    ''' </summary>
    Public Function OpenUpgradeManager(ByVal folder As String, ByVal arguments As String) As Boolean
        Try
            Dim path As String = System.IO.Path.Combine(folder, "GardetiaUpgradeManager.exe")
            If Not System.IO.File.Exists(path) Then Return False
            Dim psi As New ProcessStartInfo() With {.FileName = path, .Arguments = arguments, .WorkingDirectory = folder, .UseShellExecute = True}
            Process.Start(psi)
            Return True
        Catch ex As Exception

        End Try

        Return False
    End Function

End Class
