Imports System.IO

Public Class ConfigForm
    ''' <summary>
    ''' Number of ShortMessageTimer ticks the status label still has to stay up. shortMessage sets
    ''' it and the timer counts it down to zero.
    ''' </summary>
    Dim shortMessageCount As Integer
    ''' <summary>
    ''' Name of the channel the edit fields belong to. newDataEntered finds the channelInfo column
    ''' to update by matching this name against row 0.
    ''' </summary>
    Dim currentSelectedChannel As String
    ''' <summary>
    ''' True while the code itself fills the edit fields, so their change handlers don't copy those
    ''' values back into channelInfo.
    ''' </summary>
    Dim newItemSelected As Boolean = False

    Private Sub ConfigForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        fillBoxes()

    End Sub

    Private Sub ShortMessageTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShortMessageTimer.Tick

        ' Each tick takes one off the message's life and swaps its colour. shortMessage("Saved",
        ' 5) shows a flashing "Saved" for five ticks and then blanks it, while a count of 999
        ' keeps "Needs Saving" up unless another message resets the count.
        shortMessageCount = shortMessageCount - 1
        If shortMessageCount = 0 Then
            ShortMessageLabel.Text = ""
            ShortMessageTimer.Enabled = False
        End If
        'flash saved message
        If ShortMessageLabel.ForeColor = Color.Red Then ShortMessageLabel.ForeColor = Color.Black Else ShortMessageLabel.ForeColor = Color.Red

    End Sub

    ''' <summary>
    ''' The second argument is the channelInfo row to write: 3 is the search string here, 4 the id
    ''' and 5 the icon below, 2 the source, 0 the name and 1 the use flag.
    ''' </summary>
    Private Sub SearchTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchTextBox.TextChanged

        If newItemSelected = False Then newDataEntered(Me.SearchTextBox.Text, 3)

    End Sub

    Private Sub IDTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDTextBox.TextChanged

        If newItemSelected = False Then newDataEntered(Me.IDTextBox.Text, 4)

    End Sub
    Private Sub IconTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconTextBox.TextChanged

        If newItemSelected = False Then newDataEntered(Me.IconTextBox.Text, 5)

    End Sub
    ''' <summary>
    ''' A rename moves the entry to the end of whichever list holds it: the old name is removed, the
    ''' new one is appended and then reselected so the selection follows the channel.
    ''' </summary>
    Private Sub NameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameTextBox.TextChanged

        If newItemSelected = False Then
            If Me.ChannelsAvailableListBox.SelectedIndex > -1 Then 'update channel name in listbox
                Me.ChannelsAvailableListBox.Items.Remove(currentSelectedChannel)
                Me.ChannelsAvailableListBox.Items.Add(Me.NameTextBox.Text)
                Me.ChannelsAvailableListBox.SelectedIndex = Me.ChannelsAvailableListBox.FindStringExact(Me.NameTextBox.Text)
            End If
            If Me.ChannelsSelectedListBox.SelectedIndex > -1 Then
                Me.ChannelsSelectedListBox.Items.Remove(currentSelectedChannel)
                Me.ChannelsSelectedListBox.Items.Add(Me.NameTextBox.Text)
                Me.ChannelsSelectedListBox.SelectedIndex = Me.ChannelsSelectedListBox.FindStringExact(Me.NameTextBox.Text)
            End If

            ' Must run before currentSelectedChannel takes the new name, because newDataEntered
            ' finds the column by the old name. For example, typing "TV3" over "TV" writes "TV3"
            ' into the column named "TV", and only after that does the field track "TV3".
            newDataEntered(Me.NameTextBox.Text, 0)
            currentSelectedChannel = Me.NameTextBox.Text
            Me.ShortMessageLabel.Text = "Needs Saving"
            Me.ShortMessageLabel.ForeColor = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Clearing the other list leaves at most one list with a selection. The "use" or "" passed on
    ''' is stored by itemSelected as the channel's flag, matching the list it was clicked in.
    ''' </summary>
    Private Sub ChannelsSelectedListBox_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChannelsSelectedListBox.MouseClick

        If Me.ChannelsSelectedListBox.SelectedIndex > -1 Then
            Me.ChannelsAvailableListBox.SelectedIndex = -1
            itemSelected(Me.ChannelsSelectedListBox.SelectedItem.ToString, "use")
        End If

    End Sub

    Private Sub ChannelsAvailableListBox_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChannelsAvailableListBox.MouseClick

        If Me.ChannelsAvailableListBox.SelectedIndex > -1 Then
            Me.ChannelsSelectedListBox.SelectedIndex = -1
            itemSelected(Me.ChannelsAvailableListBox.SelectedItem.ToString, "")
        End If

    End Sub
   
    Private Sub SourceComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceComboBox.SelectedIndexChanged

        If newItemSelected = False Then newDataEntered(Me.SourceComboBox.Text, 2)

    End Sub

    ''' <summary>
    ''' Relies on the single click that comes before the double click having set
    ''' currentSelectedChannel, so the "use" flag lands on the channel being moved. The item is
    ''' added to the other list before removal because SelectedItem is lost once it is removed.
    ''' </summary>
    Private Sub ChannelsAvailableListBox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChannelsAvailableListBox.DoubleClick

        If Me.ChannelsAvailableListBox.SelectedIndex > -1 Then
            newDataEntered("use", 1)
            Me.ChannelsSelectedListBox.Items.Add(Me.ChannelsAvailableListBox.SelectedItem)
            Me.ChannelsAvailableListBox.Items.Remove(Me.ChannelsAvailableListBox.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Same move in reverse, clearing the flag so the channel is saved without a use element.
    ''' </summary>
    Private Sub ChannelsSelectedListBox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChannelsSelectedListBox.DoubleClick

        If Me.ChannelsSelectedListBox.SelectedIndex > -1 Then
            newDataEntered("", 1)
            Me.ChannelsAvailableListBox.Items.Add(Me.ChannelsSelectedListBox.SelectedItem)
            Me.ChannelsSelectedListBox.Items.Remove(Me.ChannelsSelectedListBox.SelectedItem)
        End If
    End Sub

    Private Sub ViewCodeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewCodeButton.Click

        Dim ViewCodeForm As New ViewCodeForm
        pageToView = Me.SourceComboBox.Text
        ViewCodeForm.ShowDialog()

    End Sub

    Private Sub NewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewButton.Click

        ' channelInfo holds six rows per channel, so Length / 6 is the channel count and also the
        ' index of the column to append. For example, 3 channels give a Length of 18 and a new
        ' index of 3.
        Dim thisChannel As Integer = Math.Round(channelInfo.Length / 6)
        Me.ChannelsAvailableListBox.Items.Add("New")
        ' Preserve lets only the last dimension grow, which is why channels are columns. Rows 1, 2
        ' and 5 of the new column stay Nothing until edited, and a second "New" shares its name
        ' with the first, so edits reach only the first.
        ReDim Preserve channelInfo(5, thisChannel) 'Preserve keeps your data
        channelInfo(0, thisChannel) = "New"
        channelInfo(3, thisChannel) = "New"
        channelInfo(4, thisChannel) = "99"

    End Sub
    ''' <summary>
    ''' Removes the selected channel from its list and closes the gap in channelInfo by shifting
    ''' later columns one place left, then trimming the last column.
    ''' </summary>
    Private Sub DelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelButton.Click

        Dim thisChannel As Integer
        Dim thisOldChannel As Integer
        Dim nameField As String
        Dim firstLoop As Boolean

        nameField = ""
        firstLoop = True

        If Me.ChannelsAvailableListBox.SelectedIndex > -1 Then
            nameField = Me.ChannelsAvailableListBox.SelectedItem.ToString
            Me.ChannelsAvailableListBox.Items.RemoveAt(Me.ChannelsAvailableListBox.SelectedIndex)
        End If

        If Me.ChannelsSelectedListBox.SelectedIndex > -1 Then
            nameField = Me.ChannelsSelectedListBox.SelectedItem.ToString
            Me.ChannelsSelectedListBox.Items.RemoveAt(Me.ChannelsSelectedListBox.SelectedIndex)
        End If
        If nameField = "" Then Exit Sub
        For thisChannel = 0 To Math.Round(channelInfo.Length / 6) - 1
            If firstLoop = True And nameField = channelInfo(0, thisChannel) Then
                firstLoop = False
                ' With 4 channels and index 1 deleted, columns 2 and 3 move to 1 and 2, and the
                ' loop leaves thisOldChannel at 3, so the ReDim below keeps columns 0 to 2.
                ' Deleting the last column skips the copy but still leaves thisOldChannel at count
                ' - 1.
                For thisOldChannel = thisChannel To Math.Round(channelInfo.Length / 6) - 2
                    channelInfo(0, thisOldChannel) = channelInfo(0, thisOldChannel + 1)
                    channelInfo(1, thisOldChannel) = channelInfo(1, thisOldChannel + 1)
                    channelInfo(2, thisOldChannel) = channelInfo(2, thisOldChannel + 1)
                    channelInfo(3, thisOldChannel) = channelInfo(3, thisOldChannel + 1)
                    channelInfo(4, thisOldChannel) = channelInfo(4, thisOldChannel + 1)
                    channelInfo(5, thisOldChannel) = channelInfo(5, thisOldChannel + 1)
                Next
                ReDim Preserve channelInfo(5, thisOldChannel - 1)
                ' Held True while the fields are cleared, as itemSelected does, so that their change
                ' handlers write nothing into a channel that shares the deleted one's name.
                newItemSelected = True
                Me.NameTextBox.Text = ""
                Me.IconTextBox.Text = ""
                Me.IDTextBox.Text = ""
                Me.SearchTextBox.Text = ""
                newItemSelected = False
                currentSelectedChannel = ""
                shortMessage("Needs Saving", 999)
                ' The outer loop's bound was fixed before the array shrank, so jumping past it
                ' ends the loop before it reads a column that no longer exists.
                thisChannel = 999999
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps one backup: the previous .bak is removed, the current file is renamed to it, and a new
    ''' file is written from channelInfo and the form's settings.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Dim sFileNameBack As String
        Dim thisChannel As Integer

        ' Swaps the last three characters for "bak", so "channels.xml" becomes "channels.bak".
        sFileNameBack = Mid(_configFile, 1, _configFile.Length - 3) & "bak"

        If File.Exists(sFileNameBack) Then
            File.Delete(sFileNameBack)  'Delete previous backup file
        End If

        If File.Exists(_configFile) Then
            File.Move(_configFile, sFileNameBack)   'Backup current config file
        End If

        ' Because the old file was moved first, OpenMode.Output creates a fresh file. If writing
        ' stops part way, the previous settings remain in the .bak file.
        FileOpen(1, _configFile, OpenMode.Output)

        PrintLine(1, "<?xml version=""1.0"" encoding=""utf-8""?>")
        PrintLine(1, "<tv generator-info-name=""STSnzXML"">")
        PrintLine(1, Chr(9) & "<config>")
        PrintLine(1, Chr(9) & Chr(9) & "<type>GBPVR</type>")
        PrintLine(1, Chr(9) & Chr(9) & "<defaultDays>" & Me.daysComboBox.Text & "</defaultDays>")
        If _writeFlags = True Then
            PrintLine(1, Chr(9) & Chr(9) & "<writeFlags />")
        End If
        PrintLine(1, Chr(9) & "</config>")
        For thisChannel = 0 To Math.Round(channelInfo.Length / 6) - 1
            PrintLine(1, Chr(9) & "<channel>")
            ' Escape turns &, <, >, quotes and apostrophes into entities so channel text can't
            ' break the hand-built XML.
            PrintLine(1, Chr(9) & Chr(9) & "<channel-name>" & System.Security.SecurityElement.Escape(channelInfo(0, thisChannel)) & "</channel-name>")
            ' Only the flag value "use" writes the empty element; "" or Nothing writes none.
            If channelInfo(1, thisChannel) = "use" Then
                PrintLine(1, Chr(9) & Chr(9) & "<use />")
            End If
            PrintLine(1, Chr(9) & Chr(9) & "<provider>" & System.Security.SecurityElement.Escape(channelInfo(2, thisChannel)) & "</provider>")
            PrintLine(1, Chr(9) & Chr(9) & "<search-string>" & System.Security.SecurityElement.Escape(channelInfo(3, thisChannel)) & "</search-string>")
            PrintLine(1, Chr(9) & Chr(9) & "<id>" & System.Security.SecurityElement.Escape(channelInfo(4, thisChannel)) & "</id>")
            PrintLine(1, Chr(9) & Chr(9) & "<icon>" & System.Security.SecurityElement.Escape(channelInfo(5, thisChannel)) & "</icon>")
            PrintLine(1, Chr(9) & "</channel>")
        Next
        PrintLine(1, "</tv>")
        FileClose(1)

        shortMessage("Saved", 5)

    End Sub

    ''' <summary>
    ''' Writes dataIn into row index of the first column whose name equals currentSelectedChannel.
    ''' Later columns with the same name are left alone, and if none matches nothing is stored,
    ''' though "Needs Saving" is still shown.
    ''' </summary>
    Private Sub newDataEntered(ByVal dataIn As String, index As Integer)

        Dim thisChannel As Integer
        Dim firstLoop As Boolean

        firstLoop = True

        For thisChannel = 0 To Math.Round(channelInfo.Length / 6) - 1
            If firstLoop = True And channelInfo(0, thisChannel) = currentSelectedChannel Then
                channelInfo(index, thisChannel) = dataIn
                firstLoop = False
            End If
        Next

        shortMessage("Needs Saving", 999)

    End Sub

    Private Sub itemSelected(ByVal thisItem As String, ByVal use As String)

        Dim thisChannel As Integer
        currentSelectedChannel = thisItem
        ' Set before the fields are cleared and refilled so that their change handlers, including
        ' the source combo's, write nothing back.
        newItemSelected = True

        ' SearchTextBox is not cleared here, so it keeps the last value when no column matches.
        Me.IDTextBox.Text = ""
        Me.NameTextBox.Text = ""
        Me.IconTextBox.Text = ""

        For thisChannel = 0 To Math.Round(channelInfo.Length / 6) - 1
            If channelInfo(0, thisChannel) = thisItem Then
                Me.NameTextBox.Text = channelInfo(0, thisChannel)
                ' Only these four provider strings move the combo, and their indexes must match
                ' the item order added in fillBoxes. Any other value leaves the previous choice
                ' showing.
                If channelInfo(2, thisChannel) = "TCL" Then Me.SourceComboBox.SelectedIndex = 0
                If channelInfo(2, thisChannel) = "TCL + desc" Then Me.SourceComboBox.SelectedIndex = 1
                If channelInfo(2, thisChannel) = "XCN" Then Me.SourceComboBox.SelectedIndex = 2
                If channelInfo(2, thisChannel) = "Freeview" Then Me.SourceComboBox.SelectedIndex = 3
                Me.SearchTextBox.Text = channelInfo(3, thisChannel)
                Me.IDTextBox.Text = channelInfo(4, thisChannel)
                Me.IconTextBox.Text = channelInfo(5, thisChannel)
                ' Unlike newDataEntered, this touches every column with the name, storing the flag
                ' of the list the item was clicked in.
                channelInfo(1, thisChannel) = use
            End If
        Next
        newItemSelected = False

    End Sub
    Private Sub fillBoxes()

        Me.VersionLabel.Text = STSversion
        Me.typeComboBox.Items.Add("GBPVR")
        If type = "GBPVR" Then Me.typeComboBox.SelectedIndex = 0
        Me.daysComboBox.Items.Add("0")
        Me.daysComboBox.Items.Add("1")
        Me.daysComboBox.Items.Add("2")
        Me.daysComboBox.Items.Add("3")
        Me.daysComboBox.Items.Add("4")
        Me.daysComboBox.Items.Add("5")
        Me.daysComboBox.Items.Add("6")
        ' Items "0" to "6" sit at indexes 0 to 6, so the index equals the day count. A noOfDays
        ' value outside 0 to 6 throws.
        Me.daysComboBox.SelectedIndex = noOfDays
        Dim channelCount As Integer
        ' Channels flagged "use" start in the selected list, and all others start in the available
        ' list.
        For channelCount = 0 To Math.Round(channelInfo.Length / 6) - 1
            If channelInfo(1, channelCount) = "use" Then
                Me.ChannelsSelectedListBox.Items.Add(channelInfo(0, channelCount))
            Else
                Me.ChannelsAvailableListBox.Items.Add(channelInfo(0, channelCount))
            End If
        Next
        Me.SourceComboBox.Items.Add("TCL")
        Me.SourceComboBox.Items.Add("TCL + desc")
        Me.SourceComboBox.Items.Add("XCN")
        Me.SourceComboBox.Items.Add("Freeview")
        ' Selecting index 0 raises SourceComboBox_SelectedIndexChanged, which goes through
        ' newDataEntered and posts "Needs Saving". The label is blanked below so the form opens
        ' without that message.
        Me.SourceComboBox.SelectedIndex = 0

        Me.ShortMessageLabel.Text = ""

    End Sub

    ''' <summary>
    ''' The count is in timer ticks, and the timer restarts even if a message is already showing.
    ''' </summary>
    Private Sub shortMessage(ByVal message As String, ByVal newShortMessageCount As Integer)

        Me.ShortMessageLabel.Text = message
        shortMessageCount = newShortMessageCount
        Me.ShortMessageTimer.Enabled = True

    End Sub
End Class
