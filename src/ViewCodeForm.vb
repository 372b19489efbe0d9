Public Class ViewCodeForm
    Private i As Integer
    Private myURL As String

    ''' <summary>
    ''' Only the placeholder and the instructions are set here. The TCL and XCN downloads run on
    ''' LoadTimer's first tick so the form can show first. Freeview loads here, before the form is
    ''' shown.
    ''' </summary>
    Private Sub ViewCodeForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        displayHTMLListBox.Width = Me.Width - 7
        displayHTMLListBox.Height = Me.Height - 60

        i = 0 ''initilise the counter

        While displayHTMLListBox.Items.Count > 0
            displayHTMLListBox.Items.RemoveAt(0)
        End While
        ' Every load path removes item 0 before adding results, so this placeholder must be the
        ' only item.
        displayHTMLListBox.Items.Add("Loading, please wait...")


        Select Case pageToView

            Case "TCL"
                doTCL(True)
            Case "TCL + desc"
                doTCL(True)

            Case "XCN"
                doDownload_XMLTV_CO_NZ(True)

            Case "Freeview"
                freeview()

        End Select

    End Sub

    Private Sub doDownload_XMLTV_CO_NZ(ByVal startUp As Boolean)
        If startUp = True Then
            'ok now load and execute the stuff we want at start up
            InstructionsLabel.Text = "Instructions: The search string is in between the quotes"

        Else

            myURL = "http://download.xmltv.co.nz/?archive=none&icons=large&links=xmltv&provider=freeview&channels=FV-tv3plus1,FV-tvcentral,TC-RNZ2,TC-TV1A,TC-TV2A,TC-TV4,TC-WSK3,YH-1-59,YH-1-60"
            downloadPage(myURL)
            displayHTMLListBox.Items.RemoveAt(0)

            ' i was reset to 0 in Load. The loop depends on the end marker written by
            ' downloadPage.
            Do Until downloadURLpageData(i) = "<--Stop-->"
                If InStr(downloadURLpageData(i), "channel id") > 0 Then displayHTMLListBox.Items.Add(downloadURLpageData(i))
                i = i + 1
            Loop
        End If
    End Sub

    Private Sub freeview()
        Dim lineCount As Integer
        Dim myURL As String = "http://epg-download.example/EPGC.xml"
        lineCount = 0
        ' A local copy is read instead of downloading. EPGC_s.xml wins when both files exist.
        If System.IO.File.Exists("EPGC.xml") = True Or System.IO.File.Exists("EPGC_s.xml") = True Then

            If System.IO.File.Exists("EPGC.xml") Then myURL = "EPGC.xml"
            If System.IO.File.Exists("EPGC_s.xml") Then myURL = "EPGC_s.xml"

            ReDim downloadURLpageData(100000)

            FileOpen(4, myURL, OpenMode.Input)

            While Not EOF(4)
                downloadURLpageData(lineCount) = LineInput(4)
                lineCount = lineCount + 1
            End While
            downloadURLpageData(lineCount) = "<--Stop-->"
            FileClose(4)
        Else
            'download the file
            downloadPage(myURL)
            lineCount = webpageLineCount
        End If

            displayHTMLListBox.Items.RemoveAt(0)

            ' In both branches lineCount is the index of the end marker, so the loop covers every line
            ' plus the marker, which never matches.
            For i As Integer = 0 To lineCount
                If downloadURLpageData(i).Contains("<display-name>") Then
                    displayHTMLListBox.Items.Add(downloadURLpageData(i).Replace("<display-name>", "").Replace("</display-name>", "").Trim)
                End If
            Next

    End Sub

    Private Sub doTCL(ByVal startUp As Boolean)
        If startUp = True Then
            'ok now load and execute the stuff we want at start up
            InstructionsLabel.Text = "Instructions: The search string you are looking for is between the second set of <b> && </b>"
        Else
            myURL = "http://www.telstraclear.co.nz/residential/inhome/homemedia/tvg-gridacross-base.cfm"
            downloadPage(myURL)
            displayHTMLListBox.Items.RemoveAt(0)

            ' This index counts non-blank lines, since downloadPage drops blank ones. Shorter
            ' pages are scanned from 0.
            If webpageLineCount > 18 Then
                i = 18 ''Channel names are only displayed on line 18, lowest channel number.
            End If

            Do While downloadURLpageData(i) <> "<--Stop-->" ''data changes all the time based on channel selected and time selected.
                If InStr(downloadURLpageData(i), "onmouseover") > 0 Or InStr(downloadURLpageData(i), "QQonClick") > 0 Then
                    displayHTMLListBox.Items.Add(downloadURLpageData(i))
                End If

                i = i + 1

            Loop
        End If

    End Sub

    Private Sub ViewCodeForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        displayHTMLListBox.Width = Me.Width - 7
        displayHTMLListBox.Height = Me.Height - 60
    End Sub

    Private Sub LoadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTimer.Tick
        ' Disabled first so the download runs only once per form.
        LoadTimer.Enabled = False
        ''this waits for the first screen to finish
        ''call the view drop down code and execute.
        Select Case pageToView

            Case "TCL"
                doTCL(False)

            Case "TCL + desc"
                doTCL(False)

            Case "XCN"
                doDownload_XMLTV_CO_NZ(False)
              
        End Select


    End Sub
End Class
