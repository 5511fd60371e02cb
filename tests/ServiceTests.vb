''' <summary>
''' Runs DirMon Service under mono-service, as the README does, and reads what it writes to the
''' event log: Mono keeps each entry as a numbered file under FOLDER/Application/.
''' </summary>
Public Class ServiceTests
    ''' <summary>
    ''' Root is the nearest directory above the test binaries that holds start.sh; Run executes
    ''' commands there, so relative paths like run/eventlog resolve under it.
    ''' </summary>
    Private Shared ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)

    Private Shared Function FindRoot(ByVal Dir As String) As String
        Do Until File.Exists(Path.Combine(Dir, "start.sh"))
            ' Trimming the trailing slash makes GetDirectoryName step up a level: "/a/b/" alone
            ' would give "/a/b", but "/a/b" gives "/a".
            Dir = Path.GetDirectoryName(Dir.TrimEnd("/"c))
        Loop
        Return Dir
    End Function

    Private Shared Function Run(ByVal Command As String) As Integer
        ' The command goes inside double quotes for sh -c, so callers quote with single quotes
        ' instead.
        Dim Info As New ProcessStartInfo("sh", "-c """ & Command & """")
        Info.WorkingDirectory = Root
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Using Started As Process = Process.Start(Info)
            ' Draining stdout before WaitForExit keeps the child from blocking on a full pipe.
            Started.StandardOutput.ReadToEnd()
            Started.WaitForExit()
            Return Started.ExitCode
        End Using
    End Function

    Private Shared Function WaitFor(ByVal Done As Func(Of Boolean)) As Boolean
        ' 600 tries of 100 ms poll for about a minute; False means the condition never held.
        For Tries As Integer = 1 To 600
            If Done() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>Waits for Count entries in Folder and returns them in order, each as "Type: Message".</summary>
    Private Shared Function Entries(ByVal Folder As String, ByVal Count As Integer) As String()
        WaitFor(Function() Directory.Exists(Folder) AndAlso Directory.GetFiles(Folder).Length >= Count)
        Thread.Sleep(200)
        ' Entry files have numeric names, so sorting by their integer value puts 10 after 9 rather
        ' than after 1.
        Return Directory.GetFiles(Folder).OrderBy(Function(F) CInt(Path.GetFileNameWithoutExtension(F))).Select(
            Function(F)
                ' Limiting the split to 7 parts keeps the whole message, line breaks included, in
                ' Lines(6); Lines(1) holds "EntryType: n".
                Dim Lines As String() = File.ReadAllText(F).TrimEnd(ChrW(0)).Split({vbLf}, 7, StringSplitOptions.None)
                Return CType(CInt(Lines(1).Substring("EntryType: ".Length)), EventLogEntryType).ToString() & ": " & Lines(6)
            End Function).ToArray()
    End Function

    <Fact>
    Public Sub StartsAndStopsDirMon()
        Dim Log As String = Path.Combine(Root, "run/eventlog")
        ' Starting from an empty log makes this run's entries the first ones, so the counts 2 and
        ' 4 line up.
        If Directory.Exists(Log) Then Directory.Delete(Log, True)
        ' A program at the path's first word, C:\Program, must not run in DirMon.exe's place.
        Run("mkdir -p run/C: && ln -sf $PWD/stubs/DirMon.exe run/C:/Program && ln -sf $PWD/stubs/DirMon.exe 'run/C:\Program'")

        Assert.Equal(0, Run("./start.sh"))
        Assert.Equal({"Information: Starting DirMon Service", "Information: StartedDirMon Service"}, Entries(Log & "/Application", 2))
        Assert.True(WaitFor(Function() Run("pgrep -x DirMon.exe") = 0))

        ' The lock file holds the service process id, and killing it makes the service log the
        ' stop entries.
        Assert.Equal(0, Run("kill $(cat run/DirMon.lock)"))
        Assert.Equal({"Information: Stopping DirMon Service", "Information: Stopped DirMon Service"}, Entries(Log & "/Application", 4).Skip(2))
        ' pgrep exits with 1 when no process matches.
        Assert.True(WaitFor(Function() Run("pgrep -x DirMon.exe") = 1))
        Run("rm run/C:/Program 'run/C:\Program'")
    End Sub

    <Fact>
    Public Sub StartWithoutDirMonWritesTheError()
        Dim Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Dir)

        ' The working directory is the new temporary folder, so the service starts there and
        ' writes its error entry into that folder's own log.
        Run($"MONO_EVENTLOG_TYPE=local:{Dir}/eventlog mono-service -l:{Dir}/DirMon.lock -d:{Dir} {Root}/src/bin/Debug/net48/Dirmon.exe")
        Dim Written As String() = Entries(Dir & "/eventlog/Application", 2)
        Run($"kill $(cat {Dir}/DirMon.lock)")
        ' Waiting for the lock file to go away before deleting the folder.
        WaitFor(Function() Not File.Exists(Dir & "/DirMon.lock"))
        Directory.Delete(Dir, True)

        Assert.StartsWith("Error: Start Service Error, Exception=System.IO.FileNotFoundException", Written(1))
    End Sub
End Class
