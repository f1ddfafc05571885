' Each test runs the built launcher as its users do (mono VelmeTix.exe), in a temporary folder laid out
' as shared/JOBS.md shows, against the stand-in update server and the stand-in GarlaRen.exe of stubs/.
Public Class LauncherTests
    Implements IDisposable

    Private Shared ReadOnly Built As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty folder tree under
    ''' a fresh GUID, which Dispose removes.
    ''' </summary>
    Private ReadOnly _root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' CreateDirectory returns the bin folder, so Parent gives app with bin already inside;
    ''' initializers run in order, so _root is set first.
    ''' </summary>
    Private ReadOnly _app As String = Directory.CreateDirectory(Path.Combine(_root, "app", "bin")).Parent.FullName
    Private ReadOnly _served As String = Directory.CreateDirectory(Path.Combine(_root, "served", "bin")).Parent.FullName
    Private _server As Process
    Private _launcher As Process

    ' The launcher's folder as the build ships it, bin/app.ini pointed at port; installedVersion Nothing: no version.txt
    Private Sub Install(port As Integer, installedVersion As String, Optional mainInstalled As Boolean = True)
        File.Copy(Path.Combine(Built, "VelmeTix.exe"), Path.Combine(_app, "VelmeTix.exe"))
        For Each dll In Directory.GetFiles(Built, "System.*.dll")
            File.Copy(dll, Path.Combine(_app, Path.GetFileName(dll)))
        Next
        ' Points the shipped settings at this test's port by replacing localhost:8047 in the built
        ' app.ini.
        File.WriteAllText(Path.Combine(_app, "bin", "app.ini"), File.ReadAllText(Path.Combine(Built, "bin", "app.ini")).Replace("localhost:8047", "localhost:" & port))
        If installedVersion IsNot Nothing Then File.WriteAllText(Path.Combine(_app, "version.txt"), installedVersion)
        If mainInstalled Then File.Copy(Path.Combine(Built, "GarlaRen.exe"), Path.Combine(_app, "bin", "GarlaRen.exe"))
    End Sub

    ' Starts the stand-in server on a free port, serving the given version, GarlaRen.exe (unless mainServed is False) and files
    Private Function Serve(version As String, Optional mainServed As Boolean = True, Optional files As String() = Nothing) As Integer
        File.WriteAllText(Path.Combine(_served, "version.txt"), version)
        If mainServed Then File.Copy(Path.Combine(Built, "GarlaRen.exe"), Path.Combine(_served, "bin", "GarlaRen.exe"))
        ' files is a flat list of name, content pairs: {"listUpdate.cfg", "readme.txt",
        ' "readme.txt", "new"} serves listUpdate.cfg holding readme.txt and readme.txt holding
        ' new; Nothing serves no extra files.
        For i As Integer = 0 To If(files, {}).Length - 1 Step 2
            File.WriteAllText(Path.Combine(_served, files(i)), files(i + 1))
        Next
        Dim port As Integer = FreePort()
        ' Arguments are folder, port, user and password, so the server answers 401 to any request
        ' without these Basic credentials.
        _server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" {2} updater VelmeUpd2026", Path.Combine(Built, "UpdateServer.exe"), _served, port)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' The server prints its first line only after listener.Start, so reading it waits until
        ' the port accepts requests.
        _server.StandardOutput.ReadLine()
        Return port
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick an unused loopback port, released at once; when no server is
        ' started on it, the launcher gets a port nobody answers.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ' Starts the launcher; with answerMessage, checks that a message holds it open, then presses Return on it. True when it exited.
    Private Function RunLauncher(Optional answerMessage As Boolean = False) As Boolean
        _launcher = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(_app, "VelmeTix.exe") & """") With {.UseShellExecute = False})
        If answerMessage Then
            ' If the launcher exits within 5 seconds, no message held it open, and the test fails
            ' here.
            Assert.False(_launcher.WaitForExit(5000), "no message held the launcher open")
            ' Presses Return up to 20 times, about once a second, because the message box may
            ' appear late.
            For i As Integer = 1 To 20
                Process.Start("xdotool", "key Return").WaitForExit()
                If _launcher.WaitForExit(1000) Then Exit For
            Next
        End If
        ' Allows up to 30 more seconds for downloads and start-up; False means the launcher was
        ' still running.
        Return _launcher.WaitForExit(30000)
    End Function

    ' The stand-in main program writes bin/started.txt, maybe just after the launcher exited
    Private Function MainStarted() As Boolean
        For i As Integer = 1 To 20
            If File.Exists(Path.Combine(_app, "bin", "started.txt")) Then Return True
            Threading.Thread.Sleep(500)
        Next
        Return False
    End Function

    Private Function LogLines() As String()
        Dim log As String = Path.Combine(_app, "logs", "ERROR.log")
        ' A missing log file reads as no lines, so Assert.Empty passes when nothing was logged.
        Return If(File.Exists(log), File.ReadAllLines(log), {})
    End Function

    Private Function AppFile(name As String) As String
        Dim file As String = Path.Combine(_app, name)
        ' Returns Nothing for an absent file, so Assert.Null can check that a file was never
        ' written.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
    End Function

    <Fact>
    Public Sub NoSettingsFile_ShowsMessageAndExitsWithoutMainProgram()
        Install(FreePort(), "2")
        ' Without app.ini the launcher must stop at a message, so the port is never used.
        File.Delete(Path.Combine(_app, "bin", "app.ini"))
        Assert.True(RunLauncher(answerMessage:=True))
        Assert.False(MainStarted())
    End Sub

    <Fact>
    Public Sub NoUpdateLink_LogsAndStartsMainProgram()
        Install(FreePort(), "2")
        Dim ini As String = Path.Combine(_app, "bin", "app.ini")
        File.WriteAllText(ini, Text.RegularExpressions.Regex.Replace(File.ReadAllText(ini), "updateURL=.*", "updateURL="))
        Assert.True(RunLauncher())
        Assert.True(MainStarted())
        ' Assert.Single also requires that this is the only logged line.
        Assert.Contains("[GetAppInfo] No config update link found, no update.", Assert.Single(LogLines()))
    End Sub

    <Fact>
    Public Sub SameVersion_StartsMainProgramWithoutUpdate()
        ' The server and the install are both at version 2; listUpdate.cfg is served but must not
        ' appear in the app folder, which shows no update ran.
        Install(Serve("2", files:={"listUpdate.cfg", "readme.txt", "readme.txt", "new"}), "2")
        Assert.True(RunLauncher())
        Assert.True(MainStarted())
        Assert.Null(AppFile("listUpdate.cfg"))
        Assert.Empty(LogLines())
    End Sub

    <Fact>
    Public Sub ServerUnreachable_StillStartsMainProgram()
        ' Nothing listens on a FreePort port, so every request to the update server fails.
        Install(FreePort(), "2")
        Assert.True(RunLauncher())
        Assert.True(MainStarted())
    End Sub

    <Fact>
    Public Sub FreshInstall_DownloadsListAllSkippingCommentsAndRefusingOutsidePaths()
        ' The list mixes a # comment, a blank line, a path leading out of the app folder and a
        ' file the server does not have.
        Dim list As String = "# all files" & vbLf & "bin/GarlaRen.exe" & vbLf & vbLf & "readme.txt" & vbLf & "../outside.txt" & vbLf & "missing.txt" & vbLf
        ' No installed version.txt makes this a fresh install that uses listAll.cfg; outside.txt
        ' is served, so only the launcher's refusal keeps it out of _root.
        Install(Serve("3", files:={"listAll.cfg", list, "listUpdate.cfg", "bin/GarlaRen.exe", "readme.txt", "v3", "outside.txt", "x"}), Nothing, mainInstalled:=False)
        Assert.True(RunLauncher())
        Assert.Equal("v3", AppFile("readme.txt"))
        Assert.Null(AppFile("version.txt")) ' missing.txt failed: the version stays unmarked, so the next start tries again
        Assert.False(File.Exists(Path.Combine(_root, "outside.txt")))
        Assert.True(MainStarted())
        Dim lines As String() = LogLines()
        ' Expects exactly two lines: the refused path comes before the failed download of
        ' missing.txt, whose entry names both source and destination.
        Assert.Equal(2, lines.Length)
        Assert.Contains("[bwUpdater_DoWork] Invalid update path: ../outside.txt", lines(0))
        Assert.Contains("[DownloadFile]", lines(1))
        Assert.Contains("missing.txt->" & Path.Combine(_app, "missing.txt") & ":", lines(1))
    End Sub

    <Fact>
    Public Sub InstalledVersion_DownloadsListUpdate()
        ' listAll.cfg names readme.txt and listUpdate.cfg names changed.txt; with version 2
        ' installed, only changed.txt must arrive and version.txt must become 3.
        Install(Serve("3", files:={"listAll.cfg", "readme.txt", "listUpdate.cfg", "changed.txt", "readme.txt", "all", "changed.txt", "v3"}), "2")
        Assert.True(RunLauncher())
        Assert.Equal("v3", AppFile("changed.txt"))
        Assert.Null(AppFile("readme.txt"))
        Assert.Equal("3", AppFile("version.txt"))
        Assert.True(MainStarted())
    End Sub

    <Fact>
    Public Sub MainProgramMissing_IsDownloadedAndStarted()
        ' The versions match, so nothing updates, yet the missing GarlaRen.exe must still be
        ' fetched from the server's bin folder.
        Install(Serve("2"), "2", mainInstalled:=False)
        Assert.True(RunLauncher())
        Assert.True(MainStarted())
    End Sub

    <Fact>
    Public Sub MainProgramNowhere_TriesFiveTimesThenShowsMessage()
        Install(Serve("2", mainServed:=False), "2", mainInstalled:=False)
        Assert.True(RunLauncher(answerMessage:=True))
        Assert.False(MainStarted())
        ' Expects five logged attempts before the message appears.
        Assert.Equal(5, LogLines().Count(Function(l) l.Contains("[DownloadNRunMainExecFile]")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills whatever still runs after a test failed early; either process is Nothing if it was
        ' never started.
        For Each p In {_launcher, _server}
            If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
        Next
        Directory.Delete(_root, True)
    End Sub

End Class
