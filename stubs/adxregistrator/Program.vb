' Stands in for Add-in Express's registration tool (adxregistrator.exe), which registers or unregisters an
' add-in with Office. This one only records what it was asked: each command line is appended to
' adxregistrator.log next to the exe, and it exits 0.
Module Program
    Sub Main()
        Dim logFile As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\adxregistrator.log"
        System.IO.File.AppendAllText(logFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Command() & vbCrLf)
    End Sub
End Module
