Imports System.IO
Imports Xunit

''' <summary>
''' The upgrade offer at the add-in's start, in the Excel host example as Excel loads it, answered Yes, through the upgrade
''' program (003) it starts; with PostingTests' set-up, whose settings both programs read.
''' </summary>
Partial Public Class PostingTests

    <Fact>
    Public Sub A_newer_installer_in_the_network_folder_is_offered_at_start_and_Yes_has_the_upgrade_program_start_it()
        ' The working folder as the installers leave it: the tag definitions, the Chilkat library and the upgrade program.
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        My.Computer.FileSystem.CopyDirectory(Path.Combine(bin, "RenbeRio_0_Tags"), Path.Combine(root, "RenbeRio_0_Tags"))
        For Each f As String In {"ChilkatDotNet46.dll", "WelneNexDonkey.exe", "Interop.IWshRuntimeLibrary.dll", "Interop.SageDataObject.dll"}
            File.Copy(Path.Combine(bin, f), Path.Combine(root, f))
        Next
        ' A newer installer in the network folder: one that can run stands in for the msi, and records that it ran.
        Dim installer As String = Path.Combine(root, "RenbeRio_0_Examples", "WelneNexSetup.msi")
        Directory.CreateDirectory(Path.GetDirectoryName(installer))
        File.WriteAllText(installer, "#!/bin/sh" & vbLf & "echo ran > """ & installer & ".ran""" & vbLf)
        Process.Start("chmod", "+x """ & installer & """").WaitForExit()
        SetSetting("WorkingDirectory", root)
        SetSetting("LastInstallDate", "200001010000")
        SetSetting("LastInstallDateTemp", "")
        SetSetting("NetworkDirectory", "")

        Using host As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(bin, "ExcelHost.exe") & """ """ & Path.Combine(root, "Book.txt") & """") With {.UseShellExecute = False})
            Xdotool("search --sync --onlyvisible --name ""^" & ApplicationName & "$""")
            Xdotool("key Return")
            Assert.True(host.WaitForExit(60000))
        End Using

        Assert.True(Threading.SpinWait.SpinUntil(Function() File.Exists(installer & ".ran"), 30000))
        Assert.Equal(settings.FormatDate(File.GetCreationTime(installer)), Tools.Registry.getLocalUser(SettingsKey, "LastInstallDateTemp"))
    End Sub
End Class
