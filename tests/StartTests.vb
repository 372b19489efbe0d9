' J1 start, J2 version check, J3 self-update, J4 publish sizes, J5 settings.
Public Class StartTests
    Inherits ProgramTest

    ''' <summary>
    ''' One channel, one day, no flags, over TCL; shared by the tests that only need the program
    ''' started.
    ''' </summary>
    Shared ReadOnly OneChannel As String = Settings(1, False, "TV1|TCL|TV1|01|")

    <Fact>
    Public Sub J1_StartWelcomesTakesTheLockAndCleansUp()
        ' Stale flag files and an old updater in temp are expected to be deleted at start.
        File.WriteAllText("notDownloaded.txt", "")
        File.WriteAllText("noDataFound.txt", "")
        File.WriteAllText(Path.Combine(Temp, "STSupdater.exe"), "")
        Start(OneChannel)
        Assert.Equal("Welcome to STSnzXML version 1.1.3", Form.LogDisplayListBox.Items(0))
        Assert.StartsWith("Date: ", Form.LogDisplayListBox.Items(1))
        ' The lock file in temp exists while the window is open and is removed when it is
        ' disposed.
        Assert.True(File.Exists(Path.Combine(Temp, "STSnzXML.tmp")))
        Assert.False(File.Exists("notDownloaded.txt") Or File.Exists("noDataFound.txt") Or File.Exists(Path.Combine(Temp, "STSupdater.exe")))
        Form.Dispose()
        Assert.False(File.Exists(Path.Combine(Temp, "STSnzXML.tmp")))
    End Sub

    <Fact>
    Public Sub J2_VersionCheck()
        ' The first line of filesizes.txt is the site's version; when it equals the running
        ' version 1.1.3, no update is made.
        File.WriteAllText(Path.Combine(Site, "filesizes.txt"), "1.1.3" & vbCrLf & "A1|1|http://epg-download.example/STSnew.gz|STSnew.gz|STSnew.exe" & vbCrLf)
        Start(OneChannel)
        Assert.Contains("Checking version...download version the same.", Log())
        File.Delete(Path.Combine(Site, "filesizes.txt"))
        Start(OneChannel)
        Assert.Contains("Error getting version from download site: http://epg-download.example/", Log())
        Assert.Contains("Channel to process: TV1", Log())
    End Sub

    ' Lays out a download site's folder: the built exe and the updater stand-in, each beside its
    ' gzipped copy, then filesizes.txt from STSnzXML.exe -computeSizes run there as a process.
    Private Sub MakeSite(ByVal folder As String)
        For Each name As String In {"STSnzXML", "STSupdater"}
            File.Copy(Path.Combine(ExeFolder, name & ".exe"), Path.Combine(folder, name & ".exe"), True)
            ' The program's exe is gzipped as STSnew.gz and the updater as STSupdater.gz, the
            ' names that filesizes.txt lists.
            Using source As FileStream = File.OpenRead(Path.Combine(folder, name & ".exe")), gz As New GZipStream(File.Create(Path.Combine(folder, If(name = "STSnzXML", "STSnew", name) & ".gz")), CompressionMode.Compress)
                source.CopyTo(gz)
            End Using
        Next
        ' -computeSizes writes filesizes.txt into the process's working folder; the test waits up
        ' to 60 s for it.
        Dim sizes As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(ExeFolder, "STSnzXML.exe") & """ -computeSizes") With {.WorkingDirectory = folder, .UseShellExecute = False})
        Assert.True(sizes.WaitForExit(60000))
    End Sub

    <Fact>
    Public Sub J4_ComputeSizesWritesFilesizes()
        MakeSite(Environment.CurrentDirectory)
        Dim size As Func(Of String, String) = Function(name) CStr(New FileInfo(name).Length)
        ' Each update line reads "A", then the gz size, the exe size, the download URL, the gz
        ' name and the name the exe takes; for example, a 1000-byte gz of a 3000-byte exe starts
        ' "A1000|3000|".
        Assert.Equal({"1.1.3",
                      "A" & size("STSnew.gz") & "|" & size("STSnzXML.exe") & "|http://epg-download.example/STSnew.gz|STSnew.gz|STSnew.exe",
                      "A" & size("STSupdater.gz") & "|" & size("STSupdater.exe") & "|http://epg-download.example/STSupdater.gz|STSupdater.gz|STSupdater.exe"},
                     File.ReadAllLines("filesizes.txt"))
    End Sub

    <Fact>
    Public Sub J3_SelfUpdate()
        Dim filesizes As String = Path.Combine(Site, "filesizes.txt")
        Try
            MakeSite(Site)
            Dim lines() As String = File.ReadAllLines(filesizes)
            ' A site version of 1.1.4, newer than 1.1.3, makes the program update and close.
            lines(0) = "1.1.4"
            File.WriteAllLines(filesizes, lines)
            File.Delete(Path.Combine(Temp, "STSupdater.txt"))
            Start(OneChannel)
            Assert.Contains("Closing to allow update...", Log())
            ' The gz files are unpacked into temp, STSnew.exe for the program and STSupdater.exe
            ' for the updater, byte for byte as the site's exes.
            Assert.Equal(File.ReadAllBytes(Path.Combine(Site, "STSnzXML.exe")), File.ReadAllBytes(Path.Combine(Temp, "STSnew.exe")))
            Assert.Equal(File.ReadAllBytes(Path.Combine(Site, "STSupdater.exe")), File.ReadAllBytes(Path.Combine(Temp, "STSupdater.exe")))
            WaitFor(Function() File.Exists(Path.Combine(Temp, "STSupdater.txt")))
            Assert.Equal(_thisProgramName, File.ReadAllText(Path.Combine(Temp, "STSupdater.txt")))

            ' Only the first gz size changes, to 1, and the update is then expected to be reported
            ' as FAILED.
            lines(1) = "A1" & lines(1).Substring(lines(1).IndexOf("|"))
            File.WriteAllLines(filesizes, lines)
            Start(OneChannel)
            Assert.Contains("An update is available, performing update now...FAILED", Log())
        Finally
            ' Removing filesizes.txt leaves later tests with the 404 that J2 expects.
            File.Delete(filesizes)
        End Try
    End Sub

    <Fact>
    Public Sub J5_DefaultSettingsAndTheirProblems()
        Dim available() As String = Nothing
        ' Registered before Start, because with no settings file the start shows the modal config
        ' dialog.
        OnDialog(Of ConfigForm)(Function(config) config.Visible, Sub(config) available = config.ChannelsAvailableListBox.Items.Cast(Of String)().ToArray())
        Start(Nothing)
        Assert.Equal({"TV1", "TV2", "TV3", "TV3plus1", "TVNZ6", "TVNZ7"}, available)
        ' The six default channels are also written to the new settings file.
        Assert.Equal(6, Text.RegularExpressions.Regex.Matches(File.ReadAllText(_configFile), "<channel>").Count)

        ' TV1 has an empty ID and TV2's name appears twice, with different IDs.
        Start(Settings(1, False, "TV1|TCL|TV1||", "TV2|TCL|TV2|02|", "TV2|XCN|FV-tv2|03|"))
        Dim lines As List(Of String) = Form.LogDisplayListBox.Items.Cast(Of String)().ToList()
        Dim row As Integer = lines.FindIndex(Function(line) line.StartsWith("=="))
        ' The problems are listed between two identical "==" lines.
        Assert.Equal({"Channel: TV1, ID should not be empty ", "Found duplicate channel name: TV2 ", lines(row)}, lines.Skip(row + 1).Take(3))
        Assert.Contains("Channel to process: TV2", Log())
    End Sub

    <Fact>
    Public Sub CheckForDuplicatesRules()
        ' channelInfo holds the name at index 0 and the ID at index 4 for each channel column.
        ReDim channelInfo(5, 2)
        channelInfo(0, 0) = "TV1" : channelInfo(4, 0) = "01"
        channelInfo(0, 1) = "TV2" : channelInfo(4, 1) = "02"
        channelInfo(0, 2) = "TV3" : channelInfo(4, 2) = "03"
        ' Unique names and IDs give an empty result.
        Assert.Equal("", checkForDuplicates())
        ReDim Preserve channelInfo(5, 3)
        channelInfo(0, 1) = "TV1"
        channelInfo(0, 2) = "" : channelInfo(4, 2) = ""
        channelInfo(0, 3) = "TV4"
        ' Traced: TV1 is named twice; channel 2 has an empty name and an empty ID; channel 3's ID
        ' was never set, so it matches channel 2's empty ID as a duplicate and is also reported as
        ' empty.
        Assert.Equal("Found duplicate channel name: TV1 || Channel Name should not be empty || Channel: , ID should not be empty || " &
                     "Found duplicate ID's on channel Name's:  and TV4 || Channel: TV4, ID should not be empty || ", checkForDuplicates())
    End Sub
End Class
