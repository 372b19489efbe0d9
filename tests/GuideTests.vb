' J8 countdown and Start Now, J9 TCL, J10 TCL + desc, J11 XCN, J12 Freeview, J13 TVGuide.xml,
' with the stand-in site's listings (stubs/listings.xml).
Public Class GuideTests
    Inherits ProgramTest

    <Fact>
    Public Sub J8_CountdownsAndStartNow()
        Start(Settings(1, False, "TV1|TCL|TV1|01|"))
        ' Start resets CountdownCount to 60, so the first tick shows 59; the 10 ms interval then
        ' runs the countdown down quickly.
        WaitFor(Function() Form.StartInLabel.Text = "Start In: 59")
        Form.CountdownTimer1.Interval = 10
        WaitFor(Function() Log().EndsWith("Finished processing...Closing"))
        ' After the run, a second countdown to closing starts at 119.
        WaitFor(Function() Form.StartInLabel.Text = "Close In: 119")
        Form.StartNowButton.PerformClick()
        ' Start Now is expected to stop the closing countdown before it runs again.
        Assert.False(Form.CountdownTimer2.Enabled)
        WaitForRun()
        ' Two runs, the countdown's and Start Now's, give two closing lines.
        Assert.Equal(2, Form.LogDisplayListBox.Items.Cast(Of String)().Count(Function(line) line = "Finished processing...Closing"))
        ' Runs go on past the 101 message slots.
        Do While _messagesProcessed <= 101
            StartNow()
        Loop
        ' Letting the closing countdown finish disposes the form, and with it the lock file in
        ' temp goes, as J1 also checks.
        Form.CountdownTimer2.Interval = 10
        WaitFor(Function() Form.IsDisposed)
        Assert.False(File.Exists(Path.Combine(Temp, "STSnzXML.tmp")))
    End Sub

    <Fact>
    Public Sub J9_TclGuideOverTheDays()
        Start(Settings(2, False, "TV1|TCL|TV1|01|"))
        StartNow()
        ' Each day is downloaded and logged with its date as dd/MM/yyyy.
        Assert.Contains("Downloading TCL pages for " & Date.Today.ToString("dd/MM/yyyy") & "...Finished", Log())
        Assert.Contains("Downloading TCL pages for " & Date.Today.AddDays(1).ToString("dd/MM/yyyy") & "...Finished", Log())
        ' Five programmes a day over two days give nine: today's Fair Go ends at 0030 tomorrow,
        ' and the last day's final programme is not in the guide.
        Assert.Equal({Today & "0030 " & Today & "0600 Late News | ",
                      Today & "0600 " & Today & "0930 Breakfast | ",
                      Today & "0930 " & Today & "1200 Good Morning | ",
                      Today & "1200 " & Today & "1930 Midday Movie: The Hills | ",
                      Today & "1930 " & Tomorrow & "0030 Fair Go | ",
                      Tomorrow & "0030 " & Tomorrow & "0600 Late News | ",
                      Tomorrow & "0600 " & Tomorrow & "0930 Breakfast | ",
                      Tomorrow & "0930 " & Tomorrow & "1200 Good Morning | ",
                      Tomorrow & "1200 " & Tomorrow & "1930 Midday Movie: The Hills | "}, Programmes("01"))
    End Sub

    <Fact>
    Public Sub J9_FailedDownloadThenStartNowAgain()
        ' Flags are written, so failed days are listed in notDownloaded.txt.
        Start(Settings(1, True, "TV1|TCL|TV1|01|"))
        Dim siteProxy As IWebProxy = WebRequest.DefaultWebProxy
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:9")
        Try
            StartNow()
        Finally
            WebRequest.DefaultWebProxy = siteProxy
        End Try
        Dim day As String = Date.Today.ToString("dd/MM/yyyy")
        Assert.Contains("Downloading TCL pages for " & day & "...FAILED", Log())
        Assert.Contains("Start downloading...FAILED, cannot continue", Log())
        ' After the failure, Config is expected to be usable again.
        Assert.True(Form.ConfigButton.Enabled)
        Assert.Equal({"TCL for " & Date.Today.ToString("yyyy-MM-dd") & " - 0"}, File.ReadAllLines("notDownloaded.txt"))

        StartNow()
        Assert.Contains("Downloading TCL pages for " & day & "...Finished", Log())
        Assert.EndsWith("Finished processing...Closing", Log())
        Assert.Equal(4, Programmes("01").Length)
    End Sub

    <Fact>
    Public Sub J10_TclDescriptionsFromTheDetailPages()
        Start(Settings(1, False, "TV2|TCL + desc|TV2|02|"))
        StartNow()
        ' Each description comes from the detail page that the grid's onClick line points to,
        ' chosen by start time HHmm and TCL name.
        Assert.Equal({Today & "0700 " & Today & "1100 Cartoons | Morning cartoons.",
                      Today & "1100 " & Today & "1500 Home and Away | Soap double.",
                      Today & "1500 " & Today & "2000 Hells Kitchen | Cooking contest."}, Programmes("02"))
    End Sub

    <Fact>
    Public Sub J11_XcnGuide()
        ' The search string FV-tv3 picks the feed's channel by its xcn id, and the output stamps
        ' carry no +1300 offset.
        Start(Settings(1, False, "TV3|XCN|FV-tv3|03|"))
        StartNow()
        Dim tv3() As String = Programmes("03")
        Assert.Equal({Today & "0630 " & Today & "1000 Sunrise | Morning news.",
                      Today & "1000 " & Today & "1300 The Café | Talk and food.",
                      Today & "1300 " & Today & "1800 Afternoon Movie | It's a classic.",
                      Today & "1800 " & Tomorrow & "0630 3 News | The evening news."}, tv3.Take(4))
        ' The feed repeats the channel's four programmes on each of seven days (today and the six
        ' after); the guide is expected to hold one fewer than seven times four.
        Assert.Equal(7 * 4 - 1, tv3.Length)
    End Sub

    <Fact>
    Public Sub J12_FreeviewDownloadedAndFromALocalFile()
        Start(Settings(1, False, "TVNZ6|Freeview|TVNZ 6|06|"))
        StartNow()
        Assert.Equal(Today & "0800 " & Today & "1130 Kidzone | Children's programmes.", Programmes("06")(0))

        ' A local file of three hourly programmes whose stop values are not times; each kept
        ' programme ends where the next starts, so the last one, 10:00, is expected to be dropped.
        File.WriteAllText("EPGC_s.xml", "<tv>" & vbLf & "<channel" & vbLf & "id=""9"">" & vbLf & "<display-name>Local TV</display-name>" & vbLf & "</channel>" & vbLf &
            String.Join("", {"08", "09", "10"}.Select(Function(hour) "<programme" & vbLf & "start=""20260601" & hour & "0000 +1200""" & vbLf & "stop=""x""" & vbLf & "channel=""9"">" & vbLf & "<title>Local " & hour & "</title>" & vbLf & "<desc>At " & hour & "</desc>" & vbLf & "</programme>" & vbLf)) & "</tv>" & vbLf)
        Start(Settings(1, False, "Local|Freeview|Local TV|09|"))
        StartNow()
        ' The +1200 stamps keep their clock times, 0800 and 0900, unchanged.
        Assert.Equal({"202606010800 202606010900 Local 08 | At 08", "202606010900 202606011000 Local 09 | At 09"}, Programmes("09"))
        ' After the run, EPGC.xml is expected in the folder and EPGC_s.xml gone.
        Assert.True(File.Exists("EPGC.xml") And Not File.Exists("EPGC_s.xml"))
    End Sub

    <Fact>
    Public Sub J13_TvGuideXml()
        ' The icon's &amp; is XML in the settings file, so the guide's src is expected to hold a
        ' plain &.
        Start(Settings(1, True, "TV1|TCL|TV1|01|http://icons.example/tv1.png?s=1&amp;d=1", "TV2|XCN|FV-tv2|02|", "TVNZ7|TCL|TVNZ 7|07|"))
        StartNow()
        ' No resolver, so loading the guide never fetches anything it references.
        Dim guide As New XmlDocument With {.XmlResolver = Nothing}
        guide.Load("TVGuide.xml")
        Assert.Equal({"01 TV1 http://icons.example/tv1.png?s=1&d=1", "02 TV2 ", "07 TVNZ7 "},
                     guide.SelectNodes("/tv/channel").Cast(Of XmlElement)().Select(Function(c) c.GetAttribute("id") & " " & c("display-name").InnerText & " " & If(c("icon") Is Nothing, "", c("icon").GetAttribute("src"))))
        Assert.Equal({Today & "0700 " & Today & "1100 Cartoons | Morning cartoons.",
                      Today & "1100 " & Today & "1500 Home and Away | Soap double.",
                      Today & "1500 " & Today & "2000 Hells Kitchen | Cooking contest.",
                      Today & "2000 " & Tomorrow & "0700 Late Show | Talk show."}, Programmes("02").Take(4))
        Assert.Contains(Today & "1200 " & Today & "1930 Midday Movie: The Hills | ", Programmes("01"))
        Assert.Contains("ERROR: No data found for channel: TVNZ7", Log())
        Assert.Equal({"TVNZ7"}, File.ReadAllLines("noDataFound.txt"))
        Assert.Contains("WARNING: Low on data for channel: TV1", Log())
        Assert.EndsWith("Finished processing...Closing", Log())
    End Sub
End Class
