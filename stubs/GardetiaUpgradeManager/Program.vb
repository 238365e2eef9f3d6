' Stands in for the maker's upgrade program (GardetiaUpgradeManager.exe), which the add-in's Check for
' Updates (/fromPT) and 003's OK button after an install (/fromInstall) start from the working folder.
' This one only records what it was asked: each command line is appended to GardetiaUpgradeManager.log
' next to the exe, and it exits 0.
Module Program
    Sub Main()
        Dim logFile As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\GardetiaUpgradeManager.log"
        System.IO.File.AppendAllText(logFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Command() & vbCrLf)
    End Sub
End Module
