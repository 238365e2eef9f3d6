Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' The two installer programs' own classes on temporary folders: 002's Install copy (Form1.syncFolder) and
' 003's zInstallation, which both programs use.
Public Class InstallerTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID-named folder under the temp path for each test instance, so no two tests or runs
    ''' share files. Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "InstallersTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The registry path used by the ClientInstallDirectory test. Its last part is the name passed
    ''' to createShortCuts there.
    ''' </summary>
    Private Const TestKey As String = "Software\WelneNexInstallersTests"

    Public Sub New()
        ' xUnit builds a new instance for each test, so each test gets its own empty root.
        Directory.CreateDirectory(root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(root, True)
        ' Passing False means tests that never created the key don't throw when it is absent.
        Registry.CurrentUser.DeleteSubKeyTree(TestKey, False)
    End Sub

    ''' <summary>
    ''' Writes the file and then sets its last-write time explicitly, because the sync rules compare
    ''' timestamps. Example: with t five hours back, a file stamped t.AddHours(1) is strictly newer
    ''' than one stamped t, and both lie in the past.
    ''' </summary>
    Private Function MakeFile(folder As String, name As String, text As String, written As Date) As String
        Directory.CreateDirectory(folder)
        Dim f As String = Path.Combine(folder, name)
        File.WriteAllText(f, text)
        File.SetLastWriteTime(f, written)
        Return f
    End Function

    <Fact>
    Public Sub ClientInstall_copies_missing_and_newer_files_and_keeps_newer_local_ones()
        Dim net As String = Path.Combine(root, "net"), local As String = Path.Combine(root, "local")
        ' Five hours back, so even t.AddHours(1) is earlier than the moment the sync runs.
        Dim t As Date = Now.AddHours(-5)
        ' There are three cases: a file only on net, a file newer on net, and a file newer
        ' locally.
        MakeFile(net, "missing.txt", "net", t)
        MakeFile(net, "newer.txt", "net v2", t.AddHours(1))
        MakeFile(local, "newer.txt", "local v1", t)
        MakeFile(net, "older.txt", "net v1", t)
        MakeFile(local, "older.txt", "local v2", t.AddHours(1))

        Using form As New ClientInstall.Form1
            ' count starts at 1 and is passed in. The test expects it back as 4, three more than
            ' it started with, while net holds three files.
            Dim count As Long = 1
            form.syncFolder(count, net, local)
            Assert.Equal(4L, count)
        End Using

        Assert.Equal("net", File.ReadAllText(Path.Combine(local, "missing.txt")))
        Assert.Equal("net v2", File.ReadAllText(Path.Combine(local, "newer.txt")))
        ' older.txt keeps its local text because the local copy is an hour later than the net one.
        Assert.Equal("local v2", File.ReadAllText(Path.Combine(local, "older.txt")))
    End Sub

    <Fact>
    Public Sub ClientInstall_stops_on_a_missing_source_folder()
        Using form As New ClientInstall.Form1
            ' A nonexistent source folder must raise DirectoryNotFoundException.
            Assert.Throws(Of DirectoryNotFoundException)(Sub() form.syncFolder(1, Path.Combine(root, "absent"), Path.Combine(root, "local")))
        End Using
        ' The failure must come before the destination folder is created.
        Assert.False(Directory.Exists(Path.Combine(root, "local")))
    End Sub

    <Fact>
    Public Sub Upgrade_from_network_leaves_the_running_Donkey_alone()
        Dim net As String = Path.Combine(root, "net"), local As String = Path.Combine(root, "local")
        Dim t As Date = Now.AddHours(-5)
        MakeFile(net, "WelneNexDonkey.exe", "net donkey", t.AddHours(1))
        MakeFile(local, "WelneNexDonkey.exe", "local donkey", t)
        MakeFile(net, "RenbeRio.dll", "net addin", t.AddHours(1))

        Dim installation As New WelneNexDonkey.zInstallation
        ' The third argument names a file to leave out. The local exe must stay as it was even
        ' though the net one is an hour newer, while the DLL beside it is copied.
        installation.syncFolder(net, local, "WelneNexDonkey.exe")

        Assert.Equal("local donkey", File.ReadAllText(Path.Combine(local, "WelneNexDonkey.exe")))
        Assert.Equal("net addin", File.ReadAllText(Path.Combine(local, "RenbeRio.dll")))
    End Sub

    <Fact>
    Public Sub Upgrade_to_network_publishes_only_DAT_files_of_the_Network_folder()
        ' Both sides end in a folder named Network. Here the local side is the source and net is
        ' the destination, which does not exist yet.
        Dim local As String = Path.Combine(root, "local", "Network"), net As String = Path.Combine(root, "net", "Network")
        MakeFile(local, "POSTTRAN50.DAT", "reg", Now)
        MakeFile(local, "notes.txt", "notes", Now)

        Dim installation As New WelneNexDonkey.zInstallation
        ' The skipped optional arguments keep their defaults. The fifth, ".DAT", is the extension
        ' filter.
        installation.syncFolder(local, net, , , ".DAT")

        ' An exact array match, so notes.txt or any other extra file arriving would fail the test.
        ' GetFiles also requires that the sync created the net folder.
        Assert.Equal({"POSTTRAN50.DAT"}, Directory.GetFiles(net).Select(Function(f) Path.GetFileName(f)).ToArray())
    End Sub

    <Fact>
    Public Sub Copy_rule_reports_true_only_for_a_newer_source()
        Dim net As String = Path.Combine(root, "net"), local As String = Path.Combine(root, "local")
        Dim t As Date = Now.AddHours(-5)
        MakeFile(net, "same.txt", "net", t)
        MakeFile(local, "same.txt", "local", t)
        ' gone.txt exists only locally.
        MakeFile(local, "gone.txt", "local", t)

        Dim installation As New WelneNexDonkey.zInstallation
        ' With equal timestamps on both sides, no copy is made and the result is False.
        Assert.False(installation.compareAndCopyIfNewer("same.txt", net, local, True, True))
        ' With no source file, the result is False and the local copy must survive, as checked at
        ' the end.
        Assert.False(installation.compareAndCopyIfNewer("gone.txt", net, local, True, True))
        ' The net copy is now one minute newer, so the next call must return True and overwrite
        ' the local file.
        File.SetLastWriteTime(Path.Combine(net, "same.txt"), t.AddMinutes(1))
        Assert.True(installation.compareAndCopyIfNewer("same.txt", net, local, True, True))

        Assert.Equal("net", File.ReadAllText(Path.Combine(local, "same.txt")))
        Assert.Equal("local", File.ReadAllText(Path.Combine(local, "gone.txt")))
    End Sub

    <Fact>
    Public Sub Common_network_jobs_read_the_folder_the_add_in_saves()
        ' The add-in (004) keeps the common network folder as ClientInstallDirectory.
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(TestKey & "\Settings")
            k.SetValue("ClientInstallDirectory", Path.Combine(root, "net"))
            k.SetValue("WorkingDirectory", Path.Combine(root, "local"))
        End Using

        Dim installation As New WelneNexDonkey.zInstallation
        ' The second argument matches the last part of TestKey, under whose Settings subkey the
        ' values above were written.
        installation.createShortCuts("POSTTRANONLINE", "WelneNexInstallersTests")

        Assert.Equal(Path.Combine(root, "net"), installation.CommonNetworkPath)
        Assert.Equal(Path.Combine(root, "local"), installation.LocalWokingDirectory)
        Assert.Equal("WelneNex Online", installation.appDataDirectory)
    End Sub

    <Fact>
    Public Sub Donkey_without_a_switch_acts_on_OK_with_the_switch_chosen_in_the_picker()
        ' OK ends the program, so 003 runs as its own process (its own folder, and its own HOME for Mono's
        ' registry) and its picker and result window are answered with keys through xdotool.
        Dim app As String = Path.Combine(root, "app"), home As String = Path.Combine(root, "home")
        Directory.CreateDirectory(app)
        ' The exe, the interop assemblies, and the upgrade-manager program go into a private
        ' folder. The log checked below is expected next to them.
        For Each f As String In {"WelneNexDonkey.exe", "Interop.IWshRuntimeLibrary.dll", "Interop.SageDataObject.dll", "GardetiaUpgradeManager.exe"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(app, f))
        Next
        ' The folder Mono uses for the posttranonline settings key under the HOME given to the
        ' process. Its existence stands for the key existing.
        Dim settingsKey As String = Path.Combine(home, ".mono", "registry", "CurrentUser", "software", "posttranonline")

        ' Home moves to the picker's first line.
        RunDonkeyAndChoose(app, home, "Home")
        ' 003 starts the upgrade manager without waiting for it and ends.
        Dim log As String = Path.Combine(app, "GardetiaUpgradeManager.log")
        ' Polls for up to 30 seconds, because the upgrade manager is started without waiting and
        ' may write its log after 003 has ended.
        Assert.True(Threading.SpinWait.SpinUntil(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("/fromInstall"), 30000))
        Assert.True(Directory.Exists(settingsKey))

        ' Two Downs from Home reach the third line. That choice must remove the settings key the
        ' first run created.
        RunDonkeyAndChoose(app, home, "Home Down Down")
        Assert.False(Directory.Exists(settingsKey))
    End Sub

    ''' <summary>Starts WelneNexDonkey.exe with no switch, picks the picker's line the keys move to, then presses OK.</summary>
    Private Sub RunDonkeyAndChoose(app As String, home As String, keys As String)
        ' The exe path is quoted so a temp path with spaces survives. UseShellExecute False is
        ' needed to set EnvironmentVariables.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(app, "WelneNexDonkey.exe") & """") With {.UseShellExecute = False}
        ' Keeps everything Mono writes to the registry inside root, so Dispose removes it.
        psi.EnvironmentVariables("HOME") = home
        Using p As Process = Process.Start(psi)
            ' search --sync blocks until a visible window with that title exists, so keys are not
            ' typed before the picker appears.
            Xdotool("search --sync --onlyvisible --name ""WelneNex - select an option""")
            ' The keys go 200 ms apart, and Return confirms the chosen line.
            Xdotool("key --delay 200 " & keys & " Return")
            Xdotool("search --sync --onlyvisible --name ""Install WelneNex Online""")
            Xdotool("key Return")
            ' Fails if 003 has not ended within 30 seconds after OK.
            Assert.True(p.WaitForExit(30000))
        End Using
    End Sub
End Class
