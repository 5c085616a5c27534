Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>
''' Starts the built program as a user does, in a working folder of its own under Xvfb, and answers
''' its dialogs with xdotool. Under Mono the program's Windows paths are names in that folder.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Under Mono a Windows path such as the one below is not rooted, so Path.Combine keeps it as
    ''' one file name in Work: with Work at /tmp/x, Zip is /tmp/x/C:\Temp\TotalFishv2\TFdata.zip.
    ''' </summary>
    Private ReadOnly Work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly Data As String = Path.Combine(Work, "data")
    Private ReadOnly Database As String = Path.Combine(Work, "sql", "TFData.mdf")
    Private ReadOnly Zip As String = Path.Combine(Work, "C:\Temp\TotalFishv2\TFdata.zip")
    ''' <summary>
    ''' Not ReadOnly because a test points it elsewhere between runs; Run reads it at each start, so
    ''' only the next process sees the change.
    ''' </summary>
    Private Sql As String = Path.Combine(Work, "sql")
    Private Program As Process

    Public Sub New()
        Directory.CreateDirectory(Data)
        ' Database lies inside Sql, so this folder must exist before the database file is written.
        Directory.CreateDirectory(Sql)
        File.WriteAllText(Path.Combine(Data, "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(Data, "b.txt"), "beta")
        File.WriteAllText(Database, "database one")
        ' Puts the data folder's full path into the defaults file; a test deletes this file to run
        ' without defaults.
        File.WriteAllText(Path.Combine(Work, "C:\Windows\System32\ZalmeVik\TFdefaults.txt"), "dat**" & Data & "**2**3**4**5**6**7**db**")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills a program left waiting on a dialog when a test fails before it ends.
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
    End Sub

    Private Function Run(ByVal file As String, ByVal args As String) As Process
        ' The working folder is Work, so the program's relative Windows-style names land in Work.
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Work}
        ' Connect throws an IOException when this folder does not exist, which gives the SQL
        ' failure cases.
        info.EnvironmentVariables("SQLDMO_DATA") = Sql
        Return Process.Start(info)
    End Function

    Private Sub Start(ByVal args As String)
        ' The quotes keep a path with spaces as one argument to mono.
        Program = Run("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TSbackup.exe") & """ " & args)
    End Sub

    ''' <summary>Waits for the dialog titled title, types text into it and presses Return.</summary>
    Private Sub Answer(ByVal title As String, Optional ByVal text As String = "")
        ' The ^ and $ make the whole title match, and --sync waits until such a window shows.
        Xdotool("search --sync --onlyvisible --name ""^" & title & "$""")
        If text <> "" Then Xdotool("type --delay 20 """ & text & """")
        ' xdotool stays a second after the key: Mono throws when a process ends while GoBackup reads
        ' the processes' names.
        Xdotool("key Return sleep 1")
    End Sub

    Private Sub Xdotool(ByVal args As String)
        Using p As Process = Run("xdotool", args)
            ' After 30 seconds the xdotool process is killed and the test fails instead of
            ' hanging.
            If Not p.WaitForExit(30000) Then
                p.Kill()
                Throw New TimeoutException("No answer to xdotool " & args)
            End If
        End Using
    End Sub

    Private Sub Ends()
        Assert.True(Program.WaitForExit(30000), "The program did not end.")
    End Sub

    Private Sub Backup()
        Start("")
        Answer("TSbackup")
        ' Closing Mail Support also closes frmProgress, which ends the program.
        Answer("Mail Support")
        Ends()
    End Sub

    Private Sub Restore(ByVal zipFile As String, ByVal ParamArray dialogs As String())
        ' /restore turns isBackUp off at startup.
        Start("/restore")
        Answer("Open", zipFile)
        Answer("TotalFishRestore Utility", "any password")
        ' The last dialogs differ by outcome: "TotalFish v2" on success, "TSbackup" on error,
        ' "Message" on SQL failure.
        For Each title As String In dialogs
            Answer(title)
        Next
        Ends()
    End Sub

    <Fact>
    Public Sub Backup_EndsTheApplication_ZipsDatabaseAndDataFolder()
        ' A copy of sleep under the name TotalFishv2 gives a process with that name, running 60
        ' seconds, which the backup must end.
        File.Copy("/bin/sleep", Path.Combine(Work, "TotalFishv2"))
        Dim app As Process = Run(Path.Combine(Work, "TotalFishv2"), "60")
        Backup()
        Assert.True(app.HasExited)
        Using archive As ZipArchive = ZipFile.OpenRead(Zip)
            ' Zip names each entry by the file's own name, so the data files and dbBackup.bak sit
            ' side by side.
            Assert.Equal({"a.txt", "b.txt", "dbBackup.bak"}, archive.Entries.Select(Function(entry) entry.Name).OrderBy(Function(name) name))
            Using set_ As New StreamReader(archive.GetEntry("dbBackup.bak").Open())
                ' Contains, not Equal, because the set's header strings and length come before the
                ' data.
                Assert.Contains("database one", set_.ReadToEnd())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Backup_WithoutDefaults_SaysSoAndEnds()
        File.Delete(Path.Combine(Work, "C:\Windows\System32\ZalmeVik\TFdefaults.txt"))
        Start("")
        Answer("TSbackup")
        Ends()
        Assert.False(File.Exists(Zip))
    End Sub

    <Fact>
    Public Sub Restore_BringsBackDataFolderAndDatabase()
        Backup()
        File.WriteAllText(Path.Combine(Data, "a.txt"), "changed")
        File.WriteAllText(Path.Combine(Data, "c.txt"), "new")
        ' The database file exists here, so SQLRestore succeeds only with ReplaceDatabase set.
        File.WriteAllText(Database, "database two")
        Restore(Zip, "TotalFish v2")
        ' c.txt, made after the backup, must be gone after the restore.
        Assert.Equal({"a.txt", "b.txt"}, Directory.GetFiles(Data).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(Data, "a.txt")))
        Assert.Equal("database one", File.ReadAllText(Database))
    End Sub

    <Fact>
    Public Sub Restore_OfNoZipOrIntoNoDataFolder_ShowsTheErrorAndEnds()
        File.WriteAllText(Path.Combine(Work, "bad.zip"), "no zip")
        ' bad.zip is not a zip, so the archive's Open throws when it reads it.
        Restore(Path.Combine(Work, "bad.zip"), "TSbackup")
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(Data, "a.txt")))
        Backup()
        Directory.Delete(Data, True)
        File.WriteAllText(Database, "database two")
        Restore(Zip, "TSbackup")
        ' With the data folder gone, the restore must not reach the database.
        Assert.Equal("database two", File.ReadAllText(Database))
    End Sub

    <Fact>
    Public Sub SqlFailures_ShowTheirMessages_AndEndTheJobs()
        ' This folder is never made, so Connect throws for both jobs.
        Sql = Path.Combine(Work, "no server")
        Start("")
        Answer("TSbackup")
        Answer("Message")
        Ends()
        Assert.False(File.Exists(Zip))
        Sql = Path.Combine(Work, "sql")
        Backup()
        Sql = Path.Combine(Work, "no server")
        Restore(Zip, "Message")
    End Sub

End Class
