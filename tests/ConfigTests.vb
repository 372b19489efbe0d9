' J6 the Configuration window, J7 the View Code window.
Public Class ConfigTests
    Inherits ProgramTest

    <Fact>
    Public Sub J6_EditMoveAddDeleteAndSave()
        ' The sixth field "off" leaves TV2 out of use, so it starts in the available list while
        ' TV1 is selected; the five days are changed to three before saving.
        Start(Settings(5, False, "TV1|TCL|TV1|01|", "TV2|TCL|TV2|02||off"))
        Dim old As String = File.ReadAllText(_configFile)
        Dim seen As New List(Of String)
        ' The dialog is modal, so this poll acts on it once the Config click below shows it,
        ' records each step in seen, and closes it.
        OnDialog(Of ConfigForm)(Function(config) config.Visible,
            Sub(config)
                Click(config.ChannelsAvailableListBox, "TV2")
                ' Recorded as name|search|id|source, so TV2's settings read "TV2|TV2|02|TCL".
                seen.Add(config.NameTextBox.Text & "|" & config.SearchTextBox.Text & "|" & config.IDTextBox.Text & "|" & config.SourceComboBox.Text)
                config.NameTextBox.Text = "TV2 HD"
                config.SearchTextBox.Text = "FV-tv2"
                config.IDTextBox.Text = "22"
                config.IconTextBox.Text = "tv2&hd.png"
                ' Index 2 of the source list is saved as provider XCN, as the saved file shows
                ' below, and any edit is expected to set the label to "Needs Saving".
                config.SourceComboBox.SelectedIndex = 2
                seen.Add(config.ShortMessageLabel.Text)
                ' A double-click moves the renamed channel into use, giving "TV1,TV2 HD" in the
                ' selected list.
                Click(config.ChannelsAvailableListBox, "TV2 HD", True)
                seen.Add(String.Join(",", config.ChannelsSelectedListBox.Items.Cast(Of String)()))
                config.NewButton.PerformClick()
                config.NewButton.PerformClick()
                ' Two new channels are added and one is deleted, so the new one shows ID 99 and
                ' one item, the remaining New, is left in the available list.
                Click(config.ChannelsAvailableListBox, "New")
                seen.Add(config.IDTextBox.Text)
                config.DelButton.PerformClick()
                seen.Add(CStr(config.ChannelsAvailableListBox.Items.Count))
                config.daysComboBox.SelectedIndex = 3
                config.SaveButton.PerformClick()
                seen.Add(config.ShortMessageLabel.Text)
            End Sub)
        ' Settings that don't load show a message box, which would wait for a click.
        OnDialog(Of Form)(Function(box) box.GetType().Name = "MessageBoxForm", Sub(box) seen.Add(box.Text))
        Form.ConfigButton.PerformClick()
        Assert.Equal({"TV2|TV2|02|TCL", "Needs Saving", "TV1,TV2 HD", "99", "1", "Saved"}, seen)
        ' Saving first copies the previous settings to STSconfig.bak beside the exe.
        Assert.Equal(old, File.ReadAllText(Path.Combine(ExeFolder, "STSconfig.bak")))
        Dim saved As New XmlDocument
        saved.Load(_configFile)
        Assert.Equal("3", saved.SelectSingleNode("/tv/config/defaultDays").InnerText)
        ' Only channels with a use element are in use, and the icon's ampersand is expected to
        ' come back unchanged after the save and reload.
        Assert.Equal({"TV1|TCL|TV1|01|", "TV2 HD|XCN|FV-tv2|22|tv2&hd.png"},
                     saved.SelectNodes("/tv/channel[use]").Cast(Of XmlElement)().Select(Function(c) String.Join("|", {"channel-name", "provider", "search-string", "id", "icon"}.Select(Function(field) c(field).InnerText))))
        ' The leftover new channel is saved out of use, with New as both name and search string
        ' and 99 as its ID.
        Assert.Equal("New|New|99", String.Join("|", {"channel-name", "search-string", "id"}.Select(Function(field) saved.SelectSingleNode("/tv/channel[not(use)]")(field).InnerText)))
        ' The main window's log is expected to name the renamed channel once all its queued
        ' messages are shown.
        WaitFor(Function() _messagesCurrent >= _messagesProcessed)
        Assert.Contains("Channel to process: TV2 HD", Log())
    End Sub

    <Theory>
    <InlineData("TCL", False, 9, "onmouseover=""return overlib('<b>Breakfast </b><br><b>TV1</b><br><b>06:00am-09:30am</b>');""")>
    <InlineData("XCN", False, 4, "<channel id=""FV-tv1"">")>
    <InlineData("Freeview", False, 4, "TV ONE")>
    <InlineData("Freeview", True, 1, "Local TV")>
    Public Sub J7_ViewCodeListsWhatEachReaderPicks(ByVal source As String, ByVal localFile As Boolean, ByVal count As Integer, ByVal first As String)
        Start(Settings(1, False, "TV1|TCL|TV1|01|"))
        ' With an EPGC.xml in the working folder, the Freeview reader lists that file's single
        ' display name, trimmed, rather than the four lines it gets from the site.
        If localFile Then File.WriteAllText("EPGC.xml", "<tv>" & vbLf & "<channel" & vbLf & "id=""9"">" & vbLf & "  <display-name>Local TV</display-name>" & vbLf & "</channel>" & vbLf & "</tv>" & vbLf)
        Dim lines() As String = Nothing
        Using config As New ConfigForm
            config.Show()
            config.SourceComboBox.SelectedIndex = config.SourceComboBox.FindStringExact(source)
            ' The dialog is ready once its list no longer holds the loading line.
            OnDialog(Of ViewCodeForm)(Function(view) Not view.displayHTMLListBox.Items.Contains("Loading, please wait..."),
                                      Sub(view) lines = view.displayHTMLListBox.Items.Cast(Of String)().ToArray())
            config.ViewCodeButton.PerformClick()
        End Using
        Assert.Equal(count, lines.Length)
        Assert.Equal(first, lines(0))
    End Sub
End Class
