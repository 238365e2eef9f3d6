Imports Xunit

''' <summary>Answers a program's windows on the X display with xdotool, as a user's keys would.</summary>
Public Module Desktop
    Public Sub Xdotool(args As String)
        Threading.Thread.Sleep(1000)
        Using x As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.True(x.WaitForExit(30000))
        End Using
    End Sub
End Module
