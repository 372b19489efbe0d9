Imports System.Windows.Forms
Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Collections.Generic
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Xml

Public Partial Class MainForm

    ''' <summary>
    ''' Closes file number 9, the marker opened by setPublicVars for the life of the process, before
    ''' deleting it, so the file is no longer held open when the delete runs and the next launch
    ''' finds no marker.
    ''' </summary>
    Private Sub MainForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Dim fileName As String = Environment.GetEnvironmentVariable("temp") & "\STSnzXML.tmp"
        FileClose(9)
        IO.File.Delete(fileName)
    End Sub

    ''' <summary>
    ''' With "-computeSizes" as the first argument the form only writes filesizes.txt and exits.
    ''' With no arguments the startup work is deferred to StartTimer_Tick instead of running inside
    ''' Load. Any other first argument enables neither path, so no startup work runs.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'handle update files
        Dim args() As String = System.Environment.GetCommandLineArgs
        If args.Length > 1 Then
            If args(1) = "-computeSizes" Then
                'write versions
                FileOpen(1, "filesizes.txt", OpenMode.Output)
                ' The first line is the version string. Each later line has the layout "A<gz
                ' size>|<exe size>|<url>|<temp name>|<final name>", which is the same layout
                ' doUpdate parses from the version page after its first line.
                PrintLine(1, publicVars.STSversion)
                ' The compressed size of STSnew.gz becomes the expected download size. The size of
                ' STSnzXML.exe becomes the size the decompressed STSnew.exe must match in
                ' doUpdate.
                PrintLine(1, "A" & GetFileSize("STSnew.gz") & "|" & GetFileSize("STSnzXML.exe") & "|" & publicVars.downloadURL & "STSnew.gz|STSnew.gz|STSnew.exe")
                PrintLine(1, "A" & GetFileSize("STSupdater.gz") & "|" & GetFileSize("STSupdater.exe") & "|" & publicVars.downloadURL & "STSupdater.gz|STSupdater.gz|STSupdater.exe")
                FileClose(1)
                Environment.Exit(0)
            End If
        Else

            ' StartTimer disables itself on its first tick, so the startup sequence runs once per
            ' launch.
            StartTimer.Enabled = True
        End If
    End Sub

    Private Sub StartTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartTimer.Tick
        Dim result As Boolean
        ' Order matters here. setPublicVars must run first because it sets _configFile and creates
        ' the single-instance marker. checkVersion must run before writeNewConfig because it calls
        ' machineName, which fills the _pcName written into a new config.
        StartTimer.Enabled = False
        setPublicVars()
        fileCleanup()
        clearLogDisplay()
        ' This is True whenever the server's version string differs from STSversion, even if
        ' doUpdate later fails. In that case no config is read here, and CountdownTimer2 may close
        ' the form.
        result = checkVersion()
        If result = True Then
        Else
            'do pre-processing work config etc.
            If Not File.Exists(publicVars._configFile) Then
                ' The default config gives no channel a "use" element, so the readConfig that
                ' follows never clears shallIshowConfig.
                writeNewConfig()
            End If
            readConfig()
            ' readConfig sets shallIshowConfig to False only when some channel has a "use" child
            ' element. Otherwise the configuration dialog is forced open before anything can run.
            If publicVars.shallIshowConfig = True Then
                'there are no channels set up with 'use' found so display config 
                startConfig()
                ' The log is cleared and the config re-read after the modal dialog closes, so
                ' channelInfo and shallIshowConfig reflect the config file as it stands
                ' afterwards.
                clearLogDisplay()
                readConfig()
                ConfigButton.Enabled = True
                ' Start Now stays disabled until at least one channel is marked for use.
                If publicVars.shallIshowConfig = False Then
                    StartNowButton.Enabled = True
                End If
            Else
                'start countdown
                CountdownTimer1.Enabled = True
                ConfigButton.Enabled = True
                StartNowButton.Enabled = True
            End If
            showChannelsToDownload()
        End If
    End Sub

    ''' <summary>
    ''' Sets the program folder, the config path and the single-instance marker in the temp folder;
    ''' it must run before any code that uses _configFile.
    ''' </summary>
    Private Sub setPublicVars()
        'sets public vars
        Dim _STSnzXMLtmpFile As String
        _STSnzXMLtmpFile = Environment.GetEnvironmentVariable("temp") & "\STSnzXML.tmp"
        VersionLabel.Text = publicVars.STSversion
        'work out whats this program's location
        publicVars._thisProgramLocation = publicVars._thisProgramName
        ' Strips one character at a time from the end of the program path until it ends in the
        ' directory separator. For example, "C:\Apps\STSnzXML.exe" becomes "C:\Apps\". This relies
        ' on the path containing at least one separator.
        Do Until Mid(publicVars._thisProgramLocation, publicVars._thisProgramLocation.Length, 1) = IO.Path.DirectorySeparatorChar
            publicVars._thisProgramLocation = Mid(publicVars._thisProgramLocation, 1, publicVars._thisProgramLocation.Length - 1)
        Loop
        publicVars._configFile = publicVars._thisProgramLocation & "STSconfig.xml"
        ' A marker that can be deleted is treated as left over from an earlier run. A delete that
        ' throws is taken to mean another instance still holds it open, so this instance exits.
        If IO.File.Exists(_STSnzXMLtmpFile) Then
            'already running program!
            Try
                IO.File.Delete(_STSnzXMLtmpFile)
            Catch ex As Exception
                MsgBox("STSnzXML already running")
                Environment.Exit(0)
            End Try
        End If

        ' File number 9 stays open until MainForm_Disposed closes it. While it is open, a second
        ' launch cannot delete the marker.
        FileOpen(9, _STSnzXMLtmpFile, OpenMode.Output)
    End Sub

    Private Sub CountdownTimer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CountdownTimer1.Tick
        ' CountdownCount is shared with CountdownTimer2. It is set to 20 by startConfig, 60 by
        ' doUpdate and 120 after a finished run.
        publicVars.CountdownCount = publicVars.CountdownCount - 1
        StartInLabel.Text = "Start In: " & publicVars.CountdownCount
        If publicVars.CountdownCount = 0 Then
            startProcessing()
        End If
    End Sub

    Private Sub CountdownTimer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CountdownTimer2.Tick
        ' This counts down the same shared CountdownCount. It is enabled after an update is
        ' launched or a run finishes, and the Start Now and Config buttons disable it, so any user
        ' action cancels the automatic close.
        publicVars.CountdownCount = publicVars.CountdownCount - 1
        StartInLabel.Text = "Close In: " & publicVars.CountdownCount
        If publicVars.CountdownCount = 0 Then
            Me.Close()
        End If
    End Sub

    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The list fills the form width less 3 pixels and stays 70 pixels shorter than the form.
        LogDisplayListBox.Width = Me.Width - 3
        LogDisplayListBox.Height = Me.Height - 70
    End Sub

    Private Sub StartNowButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartNowButton.Click
        'this is called when the manual start is clicked
        CountdownTimer2.Enabled = False
        ' The combined output is reset so a second run does not append to the previous run's
        ' programmes. _dp and _dpi are not reset here, so pages already recorded in _dpi are
        ' reused instead of downloaded again.
        ReDim publicVars._outputData(4, 0)
        publicVars._outputDataCount = 0
        startProcessing()
    End Sub
    Private Sub ConfigButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigButton.Click
        'this is called when the manual configure button is clicked
        'need to display the config
        CountdownTimer2.Enabled = False
        'display config
        clearLogDisplay()
        ' The config is read before the dialog as well as after it, so channelInfo matches the
        ' file both while the dialog is open and after it closes.
        readConfig()
        startConfig()
        clearLogDisplay()
        readConfig()
        showChannelsToDownload()
        If publicVars.shallIshowConfig = False Then
            StartNowButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' notDownloaded.txt and noDataFound.txt are opened in append mode during a run, so they are
    ''' removed at startup to hold only this run's entries. The relative names resolve against the
    ''' current working directory.
    ''' </summary>
    Private Sub fileCleanup()
        If IO.File.Exists("notDownloaded.txt") Then
            IO.File.Delete("notDownloaded.txt")
        End If
        If IO.File.Exists("noDataFound.txt") Then
            IO.File.Delete("noDataFound.txt")
        End If
        ' Deleting any STSupdater.exe left in temp means doUpdate's existence check can only pass
        ' for a freshly downloaded copy.
        If IO.File.Exists(Environment.GetEnvironmentVariable("temp") & "\STSupdater.exe") Then
            IO.File.Delete(Environment.GetEnvironmentVariable("temp") & "\STSupdater.exe")

        End If
    End Sub

    Private Sub clearLogDisplay()

        ' Items are removed one at a time from the front until none remain. The two header lines
        ' are then written, so the log is never left completely empty.
        Do While Me.LogDisplayListBox.Items.Count > 0
            Me.LogDisplayListBox.Items.RemoveAt(0)
        Loop
        writeLogInfo("Welcome to STSnzXML version " & publicVars.STSversion)
        writeLogInfo("Date: " & Date.Now.ToString("dd MMM yy") & " Time: " & Date.Now.ToString("HH:mm"))
    End Sub

    Private Sub writeLogInfo(ByVal dataIn As String)
        LogDisplayListBox.Items.Add(dataIn)
    End Sub

    ''' <summary>
    ''' Replaces the first list item whose text exactly equals dataToReplace, keeping its position.
    ''' If the text is not found, for example because the log was cleared in between, nothing is
    ''' written.
    ''' </summary>
    Private Sub overWriteLogInfo(ByVal dataToReplace As String, ByVal dataIn As String)
        'e.g. "Processing " & publicVars.channelInfo(0, i) & "...", "Processing " & publicVars.channelInfo(0, i) & "...Done")
        Dim _index As Integer = Me.LogDisplayListBox.Items.IndexOf(dataToReplace)
        If _index > -1 Then
            Me.LogDisplayListBox.Items.RemoveAt(_index)
            Me.LogDisplayListBox.Items.Insert(_index, dataIn)
        End If
    End Sub
    ''' <summary>
    ''' The download and processing work runs on the background worker. Both buttons stay disabled
    ''' until PassVarsTimer handles task "3" or "90", which prevents RunWorkerAsync being called
    ''' again while the worker is busy.
    ''' </summary>
    Private Sub startProcessing()
        'stop the countdown
        CountdownTimer1.Enabled = False
        StartInLabel.Text = ""
        'perform all the work in here!
        ProcessChannelsBackgroundWorker.RunWorkerAsync()
        StartNowButton.Enabled = False
        ConfigButton.Enabled = False

    End Sub

    ''' <summary>
    ''' Builds one grid URL per day, from today up to noOfDays-1 days ahead. The first pass logs a
    ''' pending line for every day not yet in _dpi. The second pass downloads the days and
    ''' overwrites each pending line. Because of the _dpi check, calling this again for another TCL
    ''' channel in the same run downloads nothing.
    ''' </summary>
    Private Sub downloadTCLpages()
        Dim _urlDate As String
        Dim _displayDate As String
        Dim _alreadyDownloaded As Boolean
        Dim j As Integer
        Dim _singleDownload As Boolean
        Dim _URL As String
        _singleDownload = True
        For i = 0 To noOfDays - 1
            _alreadyDownloaded = False
            ' FromOADate(ToOADate + i) adds i whole days while keeping the time of day, so i = 1
            ' gives tomorrow's date as yyyy-MM-dd.
            _urlDate = Date.FromOADate(Date.Now.ToOADate + i).ToString("yyyy-MM-dd")
            _displayDate = Date.FromOADate(Date.Now.ToOADate + i).ToString("dd/MM/yyyy")
            _URL = "http://www.telstraclear.co.nz/residential/inhome/homemedia/tvg-gridacross-base.cfm?c=all&f=12&v=ga&d=" & _urlDate & "&h="
            ' Scans all 51 _dpi slots. Unused slots hold Nothing and never match a URL.
            For j = 0 To 50
                If _dpi(0, j) = _URL Then
                    _alreadyDownloaded = True
                End If
            Next

            If _alreadyDownloaded = False Then
                createTaskToPass("1", "Downloading TCL pages for " & _displayDate & "...", "")
            End If
        Next

        For i = 0 To noOfDays - 1
            _alreadyDownloaded = False
            _urlDate = Date.FromOADate(Date.Now.ToOADate + i).ToString("yyyy-MM-dd")
            _displayDate = Date.FromOADate(Date.Now.ToOADate + i).ToString("dd/MM/yyyy")
            _URL = "http://www.telstraclear.co.nz/residential/inhome/homemedia/tvg-gridacross-base.cfm?c=all&f=12&v=ga&d=" & _urlDate & "&h="
            For j = 0 To 50
                If _dpi(0, j) = _URL Then
                    _alreadyDownloaded = True
                End If
            Next

            If _alreadyDownloaded = False Then
                ' In each _dpi column, row 0 holds the URL and row 1 the first _dp index kept for
                ' the page. Row 2, set below, holds the last index kept, inclusive.
                _dpi(0, _dpicount) = _URL
                _dpi(1, _dpicount) = CStr(_dpcount)

                'download first part of page
                If _singleDownload = True Then
                    downloadPage(_URL & "0")
                    integrateTCLdata()
                End If
                If downloadURLpageData(0) = "<--Stop-->" Then
                    failedToDownloadTCL(_urlDate & " - 0", _displayDate)
                    ' After the first failure _singleDownload stays False for the rest of the
                    ' loop. Later days are not downloaded, the buffer still starts with the stop
                    ' marker, and each later day is therefore reported as FAILED for its "- 0"
                    ' half.
                    _singleDownload = False
                End If
                'download second part of page
                If _singleDownload = True Then
                    downloadPage(_URL & "12")
                    integrateTCLdata()
                End If
                If downloadURLpageData(0) = "<--Stop-->" Then
                    ' The _singleDownload check keeps a day whose first half already failed from
                    ' being reported a second time.
                    If _singleDownload Then
                        failedToDownloadTCL(_urlDate & " - 12", _displayDate)
                    End If
                Else
                    createTaskToPass("2", "Downloading TCL pages for " & _displayDate & "...", "Downloading TCL pages for " & _displayDate & "...Finished")
                End If
                ' When a day kept no lines, the end index becomes one less than the start index,
                ' so processTCLpages' loop over it does nothing. The URL is still recorded, so the
                ' day is not retried in this run.
                _dpi(2, _dpicount) = CStr(_dpcount - 1)
                _dpicount = _dpicount + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Overwrites the day's pending log line with FAILED. It appends "TCL for &lt;date&gt; -
    ''' &lt;half&gt;" to notDownloaded.txt only when the config contained a writeFlags element.
    ''' </summary>
    Private Sub failedToDownloadTCL(ByVal pageDate As String, ByVal displayDate As String)
        createTaskToPass("2", "Downloading TCL pages for " & displayDate & "...", "Downloading TCL pages for " & displayDate & "...FAILED")

        If _writeFlags Then
            FileOpen(2, "notDownloaded.txt", OpenMode.Append)
            PrintLine(2, "TCL for " & pageDate)
            FileClose(2)
        End If
    End Sub

    ''' <summary>
    ''' Copies into _dp only the lines containing onmouseover= or onClick=, the two kinds of grid
    ''' line that processTCLpages later reads as adjacent pairs. _dpcount always points at the next
    ''' free slot.
    ''' </summary>
    Private Sub integrateTCLdata()
        Dim arraySize As Integer
        Dim i As Integer
        arraySize = _dp.Length - 1
        For i = 0 To downloadURLpageData.Length - 1
            If downloadURLpageData(i) = "<--Stop-->" Then
                'tcl site has had an error
                i = downloadURLpageData.Length - 1
            End If
            If InStr(downloadURLpageData(i), "onmouseover=") > 0 Or InStr(downloadURLpageData(i), "onClick=") > 0 Then
                ' The array grows by 1000 slots once fewer than about 10 remain. For example, with
                ' an upper bound of 100000 it grows when _dpcount passes 99990.
                If _dpcount + 10 > arraySize Then
                    ReDim Preserve _dp(arraySize + 1000)
                    arraySize = arraySize + 1000
                End If
                _dp(_dpcount) = downloadURLpageData(i)
                _dpcount = _dpcount + 1
            End If
        Next
    End Sub

    Private Sub downloadXCNpages()
        'XCN is stored locally and downloaded directly from XCN site
        'this is because the TCL data has channel names that each day show in a different case
        'it means that generally XCN guide is processed for this program rather than TCL but its still in there if required.
        Dim _alreadyDownloaded As Boolean
        _alreadyDownloaded = False
        Dim i As Integer
        Dim arraySize As Integer
        Dim pageLine As String
        Dim _URL As String
        arraySize = _dp.Length - 1
        ' One fixed URL covers all XCN channels, so the page is fetched at most once per run.
        ' Later XCN channels find the URL in _dpi and skip the download.
        _URL = "http://download.xmltv.co.nz/?archive=none&icons=large&links=xmltv&provider=freeview&channels=FV-tv3plus1,FV-tvcentral,TC-RNZ2,TC-TV1A,TC-TV2A,TC-TV4,TC-WSK3,YH-1-59,YH-1-60"
        For j = 0 To 50
            If _dpi(0, j) = _URL Then
                _alreadyDownloaded = True
            End If
        Next

        If _alreadyDownloaded = False Then
            _dpi(0, _dpicount) = _URL
            _dpi(1, _dpicount) = CStr(_dpcount)
            'download first part of page
            createTaskToPass("1", "Downloading XCN pages...", "")
            downloadPage(_URL)
            For i = 0 To downloadURLpageData.Length - 1
                pageLine = downloadURLpageData(i)
                If pageLine = "<--Stop-->" Then
                    'xcn site has had an error
                    i = downloadURLpageData.Length - 1
                End If
                ' Only programme open and close lines, title lines and desc lines are kept.
                ' processXCNpages expects a title line straight after the programme line, then an
                ' optional desc line.
                If InStr(pageLine, "<programme channel=") > 0 Or InStr(pageLine, "</programme>") > 0 Or InStr(pageLine, "<title>") > 0 Or InStr(pageLine, "<desc>") > 0 Then
                    If _dpcount + 10 > arraySize Then
                        ReDim Preserve _dp(arraySize + 1000)
                        arraySize = arraySize + 1000
                    End If
                    _dp(_dpcount) = pageLine
                    _dpcount = _dpcount + 1
                End If
            Next
            createTaskToPass("2", "Downloading XCN pages...", "Downloading XCN pages...Finished")
            ' This records the inclusive range of kept lines, as downloadTCLpages does.
            _dpi(2, _dpicount) = CStr(_dpcount - 1)
            _dpicount = _dpicount + 1
        End If
    End Sub

    ''' <summary>
    ''' _freeviewProcessed makes this method do nothing after its first call in a run. Within that
    ''' first call only the first Freeview channel triggers the fetch, and the others are logged as
    ''' already downloaded. Task "3" clears the flag.
    ''' </summary>
    Private Sub downloadFreeviewPages()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim _URL As String
        j = 0
        If _freeviewProcessed = False Then
            For i = 0 To channelInfo.Length / 6 - 1
                If channelInfo(1, i) = "use" And channelInfo(2, i) = "Freeview" Then
                    createTaskToPass("1", "Downloading freeview page for " & channelInfo(0, i) & "...", "")
                End If
            Next
            For i = 0 To channelInfo.Length / 6 - 1
                If channelInfo(1, i) = "use" And channelInfo(2, i) = "Freeview" Then
                    If _freeviewProcessed = False Then
                        _freeviewProcessed = True
                        _URL = "http://guide-data.example/EPGC.xml"
                        ' A local EPGC_s.xml is preferred to a download. After reading it is
                        ' renamed to EPGC.xml, so it is used only once and the next run downloads
                        ' the guide.
                        If File.Exists("EPGC_s.xml") Then
                            'file already downloaded - read it in and process
                            ReDim downloadURLpageData(100000)

                            ' Lines are read into indexes 0..j-1 and the stop marker goes at index
                            ' j. The buffer holds 100001 slots, so the file may have at most
                            ' 100000 lines.
                            FileOpen(4, "EPGC_s.xml", OpenMode.Input)
                            Do While Not EOF(4)
                                downloadURLpageData(j) = LineInput(4)
                                j = j + 1
                            Loop
                            downloadURLpageData(j) = "<--Stop-->"
                            FileClose(4)
                            If File.Exists("EPGC.xml") Then
                                File.Delete("EPGC.xml")
                            End If

                            File.Move("EPGC_s.xml", "EPGC.xml")
                        Else
                            downloadPage(_URL)
                            ' For the downloaded page, webpageLineCount plays the part of the line
                            ' count j.
                            j = webpageLineCount
                        End If


                        ' This adds exactly one slot to _dp. The copy below writes j+1 entries
                        ' starting at _dpcount, so _dp must already have that much free room.
                        ReDim Preserve _dp(_dp.Length)
                        createTaskToPass("2", "Downloading freeview page for " & channelInfo(0, i) & "...", "Downloading freeview page for " & channelInfo(0, i) & "...Finished")
                        j = j - 1
                        For k = 0 To j
                            _dp(_dpcount + k) = downloadURLpageData(k)
                        Next
                        _dpi(0, _dpicount) = _URL
                        _dpi(1, _dpicount) = CStr(_dpcount)
                        _dpi(2, _dpicount) = CStr(_dpcount + j)
                        _dpicount = _dpicount + 1

                        _dpcount = _dpcount + j + 1
                    Else
                        createTaskToPass("2", "Downloading freeview page for " & channelInfo(0, i) & "...", "Downloading freeview page for " & channelInfo(0, i) & "...Already downloaded")
                    End If
                End If
            Next

        End If

    End Sub

    Public Function checkVersion()
        'see if there is a newer version of STSnzXML
        Dim _versionString As String
        Dim _result As Boolean
        _result = False
        createTaskToPass("1", "Checking version...", "")
        downloadPage(downloadURL & "/STSconfig.php?id=" & machineName())
        If Not downloadURLpageData(0) = "<--Stop-->" And InStr(downloadURLpageData(1), ":") > 0 Then
            'page downloaded ok, better check version
            _versionString = downloadURLpageData(0)
            If _versionString <> publicVars.STSversion Then
                'there is a new version!
                _result = True
                createTaskToPass("1", "New Version: " & _versionString, "")
                createTaskToPass("1", "An update is available, performing update now...", "")
                'do updating!
                doUpdate()

            Else
                createTaskToPass("2", "Checking version...", "Checking version...download version the same.")
            End If
        Else
            'cannot get version info from download site, just process whats is here
            createTaskToPass("1", "Error getting version from download site: " & downloadURL, "")
        End If
        Return _result

    End Function

    ''' <summary>
    ''' channelInfo has six rows, 0..5, so Length / 6 is the number of channel columns. For example,
    ''' 6 channels give a Length of 36 and indexes 0..5. Each channel marked "use" gets one line
    ''' after a blank line.
    ''' </summary>
    Private Sub showChannelsToDownload()
        'work out which channels we will download
        Dim i As Integer
        createTaskToPass("1", "", "")
        For i = 0 To channelInfo.Length / 6 - 1
            If channelInfo(1, i) = "use" Then
                createTaskToPass("1", "Channel to process: " & channelInfo(0, i), "")
            End If
        Next
    End Sub

    Private Sub doUpdate()

        Dim _decompressedSize As Integer
        Dim _complete As Boolean
        Dim _tempFileName As String
        Dim dataLine As String
        Dim _finalFileName As String
        Dim i As Integer
        Dim _fileSize As Integer
        Dim _URL As String
        i = 1
        _complete = True
        Do While downloadURLpageData(i) <> "<--Stop-->"
            dataLine = downloadURLpageData(i)
            ' Lines not starting with "A" are skipped. Every line before the stop marker must be
            ' non-empty, or Substring throws.
            If dataLine.Substring(0, 1) = "A" Then
                'line to process
                'get size
                _fileSize = Val(dataLine.Substring(1, InStr(dataLine, "|") - 2).Replace(",", ""))
                dataLine = dataLine.Remove(0, InStr(dataLine, "|"))
                'get size of final decompressed file
                _decompressedSize = Val(dataLine.Substring(0, InStr(dataLine, "|") - 1).Replace(",", ""))
                dataLine = dataLine.Remove(0, InStr(dataLine, "|"))
                'get url
                _URL = dataLine.Substring(0, InStr(dataLine, "|") - 1).Replace(",", "")
                dataLine = dataLine.Remove(0, InStr(dataLine, "|"))

                'get destination file name
                _tempFileName = Environment.GetEnvironmentVariable("temp") & "\" & dataLine.Substring(0, InStr(dataLine, "|") - 1).Replace(",", "")
                dataLine = dataLine.Remove(0, InStr(dataLine, "|"))
                'get final destination file name

                _finalFileName = Environment.GetEnvironmentVariable("temp") & "\" & dataLine
                'download file and decompress it
                downloadBinaryPage(_URL, _tempFileName, _fileSize)
                If downloadSuccessful Then
                    Call DecompressFile(_tempFileName, _finalFileName)
                    'decompress file
                    'check size
                    IO.File.Delete(_tempFileName)
                    ' The decompressed file must match the expected byte count exactly, or the
                    ' whole update is marked incomplete.
                    If GetFileSize(_finalFileName) <> _decompressedSize Then
                        _complete = False
                    End If

                Else
                    _complete = False
                End If
            End If
            i = i + 1
        Loop
        If Not IO.File.Exists(Environment.GetEnvironmentVariable("temp") & "\STSupdater.exe") Then
            _complete = False
        End If
        If Not IO.File.Exists(Environment.GetEnvironmentVariable("temp") & "\STSnew.exe") Then
            _complete = False
        End If

        If _complete = True Then
            'files downloaded ok - close and open updater
            createTaskToPass("1", "Closing to allow update...", "")
            CountdownCount = 60
            ' The updater is started with this program's own path as its argument. The 60-tick
            ' close countdown then lets this instance exit.
            System.Diagnostics.Process.Start(destinationUpdater, publicVars._thisProgramName)
            CountdownTimer2.Enabled = True

        Else
            createTaskToPass("2", "An update is available, performing update now...", "An update is available, performing update now...FAILED")

        End If
    End Sub

    ''' <summary>
    ''' Per the gzip format, the last 4 bytes of the file hold the uncompressed length,
    ''' little-endian, modulo 2^32. That value sizes a single buffer holding the whole output, which
    ''' is then written to destinationFile in one call.
    ''' </summary>
    Public Sub DecompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        ' make sure the source file is there
        If Not File.Exists(sourceFile) Then Throw New FileNotFoundException

        ' create the streams and byte arrays needed
        Dim sourceStream As FileStream = Nothing
        Dim destinationStream As FileStream = Nothing
        Dim decompressionStream As GZipStream = Nothing
        Dim quartetBuffer As Byte() = Nothing

        Try
            ' convert the file size to a byte array
            Dim bytesInOriginalFile As Integer
            sourceStream = New FileStream(sourceFile, FileMode.Open)
            decompressionStream = New GZipStream(sourceStream, CompressionMode.Decompress, True)
            ' New Byte(4) {} creates 5 bytes; only the first 4 are filled and read.
            quartetBuffer = New Byte(4) {}

            'Set the position to the last 4 bytes of the stream.
            sourceStream.Position = CInt(sourceStream.Length) - 4
            'Read in the last 4 bytes of the stream.
            sourceStream.Read(quartetBuffer, 0, 4)
            'Reset the position to zero.
            sourceStream.Position = 0
            'Convert the last 4 bytes of the stream to an Int32 value.
            bytesInOriginalFile = BitConverter.ToInt32(quartetBuffer, 0)


            ' The buffer has length bytesInOriginalFile + 101. For a length of 250 it holds 351
            ' bytes: reads start at 0, 100 and 200 and take 250 bytes, and a final 100-byte
            ' request at 250 still fits within the buffer and returns 0.
            Dim tempBuffer As Byte() = New Byte(bytesInOriginalFile + 100) {}
            Dim currentIndex As Integer = 0
            Dim bytesRead As Integer = 0

            While True
                ' Each Read asks for at most 100 bytes at currentIndex and may return fewer. A
                ' return of 0 means the stream is exhausted.
                Dim bytesDecompressed As Integer = decompressionStream.Read(tempBuffer, currentIndex, 100)
                If bytesDecompressed = 0 Then
                    Exit While
                End If

                currentIndex += bytesDecompressed
                bytesRead += bytesDecompressed

            End While


            destinationStream = New FileStream(destinationFile, FileMode.Create)
            destinationStream.Write(tempBuffer, 0, bytesRead)
            destinationStream.Flush()

        Catch ex As ApplicationException
            MsgBox(ex.Message, , "An Error occured during decompression")
        Finally
            If sourceStream IsNot Nothing Then sourceStream.Close()
            ' The GZipStream was opened with leaveOpen True, so the source stream and the
            ' GZipStream are closed separately.
            If decompressionStream IsNot Nothing Then decompressionStream.Close()
            If destinationStream IsNot Nothing Then destinationStream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' FileInfo.Length throws FileNotFoundException for a missing file, so the -computeSizes run
    ''' and doUpdate's size check both need their files to exist.
    ''' </summary>
    Private Function GetFileSize(ByVal MyFilePath As String) As Long
        'Creates an FileInfo object to retrieve the information on the file in question.
        Dim fileInf As New IO.FileInfo(MyFilePath)
        'Return file size
        Return fileInf.Length
    End Function

    ''' <summary>
    ''' Stops CountdownTimer1 and resets the shared countdown to 20 before showing the dialog.
    ''' ShowDialog blocks until the configuration form closes.
    ''' </summary>
    Private Sub startConfig()
        Dim config1 As New ConfigForm
        StartInLabel.Text = ""
        CountdownCount = 20
        CountdownTimer1.Enabled = False
        config1.ShowDialog()

    End Sub

    ''' <summary>
    ''' Builds "&lt;machine name&gt;_&lt;suffix&gt;", where the suffix is characters 9 onward of the
    ''' first 12-character physical address. For example, "001122AABBCC" gives "BBCC". With no such
    ''' interface the suffix is empty, and with no interfaces at all _pcName keeps its previous
    ''' value.
    ''' </summary>
    Public Function machineName()
        'get this machine name and network address 
        'this is so the program doesn't try to download config from site
        Dim _associatedMACaddress As String
        'on the unknown chance that a txt file on the computer name stops the downloading of the config
        'add the name to the MAC so it's unlikely that that will happen
        _associatedMACaddress = ""
        For Each netInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            If netInterface.GetPhysicalAddress.ToString.Length = 12 And _associatedMACaddress = "" Then
                _associatedMACaddress = Mid(netInterface.GetPhysicalAddress.ToString, 9, 99)
            End If
            ' This assignment repeats on every interface, but once the first match sets the suffix
            ' the value no longer changes.
            publicVars._pcName = System.Environment.MachineName & "_" & _associatedMACaddress
        Next
        Return publicVars._pcName

    End Function

    ''' <summary>
    ''' Writes a default config with six channels, none marked "use", using providers TCL and XCN.
    ''' The identifier comes from _pcName, so machineName must already have run.
    ''' </summary>
    Private Sub writeNewConfig()
        FileOpen(1, publicVars._configFile, OpenMode.Output)
        PrintLine(1, "<?xml version=""1.0"" encoding=""utf-8""?>")
        PrintLine(1, "<tv generator-info-name=""STSnzXML"">")
        PrintLine(1, vbTab & "<config>")
        PrintLine(1, vbTab & vbTab & "<type>GBPVR</type>")
        PrintLine(1, vbTab & vbTab & "<defaultDays>5</defaultDays>")
        PrintLine(1, vbTab & vbTab & "<identifier>" & publicVars._pcName & "</identifier>")
        PrintLine(1, vbTab & "</config>")
        PrintLine(1, vbTab & "<channel>")
        PrintLine(1, vbTab & vbTab & "<channel-name>TV1</channel-name>")
        PrintLine(1, vbTab & vbTab & "<provider>TCL</provider>")
        PrintLine(1, vbTab & vbTab & "<search-string>TV1</search-string>")
        PrintLine(1, vbTab & vbTab & "<id>01</id>")
        PrintLine(1, vbTab & vbTab & "<icon></icon>")
        PrintLine(1, vbTab & "</channel>")
        PrintLine(1, vbTab & "<channel>")
        PrintLine(1, vbTab & vbTab & "<channel-name>TV2</channel-name>")
        PrintLine(1, vbTab & vbTab & "<provider>TCL</provider>")
        PrintLine(1, vbTab & vbTab & "<search-string>TV2</search-string>")
        PrintLine(1, vbTab & vbTab & "<id>02</id>")
        PrintLine(1, vbTab & vbTab & "<icon></icon>")
        PrintLine(1, vbTab & "</channel>")
        PrintLine(1, vbTab & "<channel>")
        PrintLine(1, vbTab & vbTab & "<channel-name>TV3</channel-name>")
        PrintLine(1, vbTab & vbTab & "<provider>XCN</provider>")
        PrintLine(1, vbTab & vbTab & "<search-string>FV-tv3</search-string>")
        PrintLine(1, vbTab & vbTab & "<id>03</id>")
        PrintLine(1, vbTab & vbTab & "<icon></icon>")
        PrintLine(1, vbTab & "</channel>")
        PrintLine(1, vbTab & "<channel>")
        PrintLine(1, vbTab & vbTab & "<channel-name>TV3plus1</channel-name>")
        PrintLine(1, vbTab & vbTab & "<provider>XCN</provider>")
        PrintLine(1, vbTab & vbTab & "<search-string>FV-tv3plus1</search-string>")
        PrintLine(1, vbTab & vbTab & "<id>04</id>")
        PrintLine(1, vbTab & vbTab & "<icon></icon>")
        PrintLine(1, vbTab & "</channel>")
        PrintLine(1, vbTab & "<channel>")
        PrintLine(1, vbTab & vbTab & "<channel-name>TVNZ6</channel-name>")
        PrintLine(1, vbTab & vbTab & "<provider>TCL</provider>")
        PrintLine(1, vbTab & vbTab & "<search-string>TVNZ 6</search-string>")
        PrintLine(1, vbTab & vbTab & "<id>06</id>")
        PrintLine(1, vbTab & vbTab & "<icon></icon>")
        PrintLine(1, vbTab & "</channel>")
        PrintLine(1, vbTab & "<channel>")
        PrintLine(1, vbTab & vbTab & "<channel-name>TVNZ7</channel-name>")
        PrintLine(1, vbTab & vbTab & "<provider>TCL</provider>")
        PrintLine(1, vbTab & vbTab & "<search-string>TVNZ 7</search-string>")
        PrintLine(1, vbTab & vbTab & "<id>07</id>")
        PrintLine(1, vbTab & vbTab & "<icon></icon>")
        PrintLine(1, vbTab & "</channel>")
        PrintLine(1, "</tv>")
        FileClose(1)
    End Sub

    ''' <summary>
    ''' Fills channelInfo from the config file. The rows are 0 name, 1 "use", 2 provider (TCL by
    ''' default), 3 search string, 4 id and 5 icon. It also sets _writeFlags, type and noOfDays,
    ''' logs duplicate problems, and finally requests the config URL with each used channel name
    ''' appended.
    ''' </summary>
    Private Sub readConfig()
        Dim _configInfo As XmlNodeList
        Dim _problems As String
        Dim _channel As Integer
        Dim _j As Integer
        Dim _problem As String
        _problem = ""
        _channel = 0

        'work out which config file to download from site
        Dim _downLoadConfigFrom As String
        Dim thisXmlConfig As XmlDocument
        Dim configType As XmlNodeList
        Dim defaultNoOfDays As XmlNodeList
        Dim writeFlags As XmlNodeList
        _downLoadConfigFrom = downloadURL & "/STSconfig.php?id=" & machineName()
        thisXmlConfig = New XmlDocument()
        ' With no XmlResolver, external resources referenced by the config file are not fetched
        ' during Load.
        thisXmlConfig.XmlResolver = Nothing

        ' File.Delete does not throw when STSnzXML.xml is absent.
        IO.File.Delete("STSnzXML.xml")
        Try
            ' If Load fails the document stays empty. channelInfo then gets zero columns and every
            ' channel loop does nothing.
            thisXmlConfig.Load(_configFile)
        Catch ex As Exception
            'error in config file 
            'print error message
            MsgBox("Error in " + _configFile)
        End Try
        writeFlags = thisXmlConfig.GetElementsByTagName("writeFlags")
        ' _writeFlags is only ever set True here, never cleared. The element's presence is enough,
        ' whatever it contains.
        If writeFlags.Count > 0 Then
            _writeFlags = True
        End If
        configType = thisXmlConfig.GetElementsByTagName("type")
        ' When the element is absent, type keeps its earlier value. When the element is empty,
        ' type falls back to "GBPVR".
        If configType.Count > 0 Then
            If configType(0).HasChildNodes Then
                [type] = configType(0).FirstChild.InnerText
            Else
                [type] = "GBPVR"
            End If
        End If
        defaultNoOfDays = thisXmlConfig.GetElementsByTagName("defaultDays")
        If defaultNoOfDays.Count > 0 Then
            If defaultNoOfDays(0).HasChildNodes Then
                ' Val returns 0 for non-numeric text, which gives no TCL days at all.
                noOfDays = Val(defaultNoOfDays(0).FirstChild.InnerText)
            Else
                noOfDays = 5
            End If
        End If
        _configInfo = thisXmlConfig.GetElementsByTagName("channel")
        ' One column per channel element. Child elements are matched by name, unknown ones are
        ' ignored, and a repeated child overwrites the earlier value.
        ReDim channelInfo(5, _configInfo.Count() - 1)
        For _channel = 0 To _configInfo.Count - 1
            For _j = 0 To _configInfo(_channel).ChildNodes.Count - 1
                If _configInfo(_channel).ChildNodes.Item(_j).Name = "channel-name" Then
                    channelInfo(0, _channel) = _configInfo(_channel).ChildNodes.Item(_j).InnerText
                End If
                If _configInfo(_channel).ChildNodes.Item(_j).Name = "use" Then
                    channelInfo(1, _channel) = "use"
                    shallIshowConfig = False
                    ' Each used channel's name is appended as "&<name>" to the config URL
                    ' requested at the end of this method.
                    _downLoadConfigFrom = _downLoadConfigFrom & "&" & channelInfo(0, _channel)
                End If
                If _configInfo(_channel).ChildNodes.Item(_j).Name = "provider" Then
                    channelInfo(2, _channel) = _configInfo(_channel).ChildNodes.Item(_j).InnerText
                End If
                If _configInfo(_channel).ChildNodes.Item(_j).Name = "search-string" Then
                    channelInfo(3, _channel) = _configInfo(_channel).ChildNodes.Item(_j).InnerText
                End If
                If _configInfo(_channel).ChildNodes.Item(_j).Name = "id" Then
                    channelInfo(4, _channel) = _configInfo(_channel).ChildNodes.Item(_j).InnerText
                End If
                If _configInfo(_channel).ChildNodes.Item(_j).Name = "icon" Then
                    channelInfo(5, _channel) = _configInfo(_channel).ChildNodes.Item(_j).InnerText
                End If
            Next
            If channelInfo(2, _channel) = Nothing Then
                channelInfo(2, _channel) = "TCL"
            End If

        Next
        _problems = checkForDuplicates()
        If _problems <> "" Then
            writeLogInfo("")
            writeLogInfo("========================================================================")
            ' Takes the text before each "||" as one problem and resumes at position length + 4.
            ' For "ab||Xcd||" this logs "ab" and then "cd". Text after the last "||" is not
            ' logged.
            Do Until InStr(_problems, "||") = 0
                _problem = Mid(_problems, 1, InStr(_problems, "||") - 1)
                _problems = Mid(_problems, _problem.Length + 4, 1000)
                writeLogInfo(_problem)
            Loop
            writeLogInfo("========================================================================")
            writeLogInfo("")
        End If
        ' This overwrites downloadURLpageData, so code that needs the version page must run before
        ' readConfig.
        downloadPage(_downLoadConfigFrom)
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and never touches controls directly: all log output goes through
    ''' createTaskToPass to PassVarsTimer. It downloads for every used channel, processes each into
    ''' _outputData, and then writes TVGuide.xml.
    ''' </summary>
    Private Sub ProcessChannelsBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ProcessChannelsBackgroundWorker.DoWork
        Dim channelToProcess As String
        Dim _doProcessing As Boolean
        _doProcessing = True

        'work out which channels we will download
        createTaskToPass("1", "", "")
        createTaskToPass("1", "Start downloading...", "")
        For i = 0 To CInt(channelInfo.Length / 6) - 1
            If channelInfo(1, i) = "use" Then
                ' Provider "TV1" triggers the TCL download but has no case in the processing loop
                ' below. Only the TCL cases check the download result for the stop condition.
                Select Case channelInfo(2, i)
                    Case "TV1"
                        Call downloadTCLpages()
                    Case "TCL"
                        Call downloadTCLpages()
                        If downloadURLpageData(0) = "<--Stop-->" Then
                            _stopProcessing = True
                        End If
                    Case "TCL + desc"
                        Call downloadTCLpages()
                        If downloadURLpageData(0) = "<--Stop-->" Then
                            _stopProcessing = True
                        End If

                    Case "XCN"
                        Call downloadXCNpages()
                    Case "Freeview"
                        Call downloadFreeviewPages()
                End Select
            End If

        Next
        ' Task "3" resets the download state and re-enables the buttons without writing any
        ' output.
        If _stopProcessing = True Then
            createTaskToPass("3", "Start downloading...", "Start downloading...FAILED, cannot continue")
            _doProcessing = False
        Else
            createTaskToPass("2", "Start downloading...", "Start downloading...Finished")
        End If


        If _doProcessing = True Then



            'start processing all the downloaded data.
            createTaskToPass("1", "Start processing...", "")
            For i = 0 To CInt(channelInfo.Length / 6) - 1
                If channelInfo(1, i) = "use" Then
                    channelToProcess = channelInfo(2, i)
                    Select Case channelToProcess
                        Case "TCL"
                            createTaskToPass("1", "Processing " & channelInfo(0, i) & "...", "")
                            ' Each processor refills _thisOutputData for one channel.
                            ' integrate_thisOutputData must follow immediately, before the next
                            ' channel overwrites it.
                            processTCLpages(channelInfo(3, i), channelInfo(0, i))
                            integrate_thisOutputData(channelInfo(4, i))
                            createTaskToPass("2", "Processing " & channelInfo(0, i) & "...", "Processing " & channelInfo(0, i) & "...Done")

                        Case "TCL + desc"
                            createTaskToPass("1", "Processing (+ downloading descriptions) " & channelInfo(0, i) & "...", "")
                            processTCLpages(channelInfo(3, i), channelInfo(0, i), True)
                            integrate_thisOutputData(channelInfo(4, i))
                            createTaskToPass("2", "Processing (+ downloading descriptions) " & channelInfo(0, i) & "...", "Processing " & channelInfo(0, i) & "...Done")
                        Case "XCN"
                            createTaskToPass("1", "Processing " & channelInfo(0, i) & "...", "")
                            processXCNpages(channelInfo(3, i), channelInfo(0, i))
                            integrate_thisOutputData(channelInfo(4, i))
                            createTaskToPass("2", "Processing " & channelInfo(0, i) & "...", "Processing " & channelInfo(0, i) & "...Done")
                        Case "Freeview"
                            createTaskToPass("1", "Processing " & channelInfo(0, i) & "...", "")
                            processFreeviewPages(channelInfo(3, i), channelInfo(0, i))
                            integrate_thisOutputData(channelInfo(4, i))
                            createTaskToPass("2", "Processing " & channelInfo(0, i) & "...", "Processing " & channelInfo(0, i) & "...Done")

                    End Select


                End If
            Next
            createTaskToPass("2", "Start processing...", "Start processing...Done")

            createTaskToPass("1", "Writing start of TVGuide.xml...", "")
            FileOpen(1, "TVGuide.xml", OpenMode.Output)

            PrintLine(1, "<?xml version=""1.0"" encoding=""utf-8""?>")
            PrintLine(1, "<!DOCTYPE tv SYSTEM ""STSnzXML.dtd"">")
            PrintLine(1, "<tv generator-info-name=""STSnzXML"">")
            For i = 0 To CInt(channelInfo.Length / 6) - 1
                If channelInfo(1, i) = "use" Then
                    ' Channel ids, names and icon paths are passed through SecurityElement.Escape
                    ' before being written into the XML.
                    PrintLine(1, "  " & "<channel id=""" & System.Security.SecurityElement.Escape(channelInfo(4, i)) & """>")
                    PrintLine(1, "    " & "<display-name>" & System.Security.SecurityElement.Escape(channelInfo(0, i)) & "</display-name>")
                    If channelInfo(5, i) <> "" Then
                        PrintLine(1, "    " & "<icon src=""" & System.Security.SecurityElement.Escape(channelInfo(5, i)) & """ />")
                    End If
                    PrintLine(1, "  " & "</channel>")
                End If
            Next
            createTaskToPass("2", "Writing start of TVGuide.xml...", "Writing start of TVGuide.xml...Done")

            createTaskToPass("1", "Writing TVGuide.xml content...", "")
            For i = 0 To _outputDataCount - 1
                ' Start and stop come from the 12-digit keys built by the processors. Each stop is
                ' the next programme's start, as set by integrate_thisOutputData.
                PrintLine(1, "  " & "<programme start=""" & _outputData(2, i) & """ stop=""" & _outputData(3, i) & """ channel=""" & _outputData(0, i) & """>")
                PrintLine(1, "    " & "<title lang=""en"">" & replaceNaughtyCharacters(_outputData(1, i)) & "</title>")
                PrintLine(1, "    " & "<desc lang=""en"">" & replaceNaughtyCharacters(_outputData(4, i)) & "</desc>")
                PrintLine(1, "  " & "</programme>")
            Next
            createTaskToPass("2", "Writing TVGuide.xml content...", "Writing TVGuide.xml content...Done")

            createTaskToPass("1", "Writing end of TVGuide.xml...", "")
            PrintLine(1, "</tv>")
            createTaskToPass("2", "Writing end of TVGuide.xml...", "Writing end of TVGuide.xml...Finished")

            FileClose(1)
            ' Task "90" logs this line and starts the 120-tick close countdown on the UI thread.
            createTaskToPass("90", "Finished processing...Closing", "")
        End If
    End Sub

    ''' <summary>
    ''' Reads every _dpi page whose URL begins with the TCL grid address. Each onmouseover line that
    ''' is followed by an onClick line and contains "&lt;b&gt;searchStr&lt;/b&gt;" yields a title, a
    ''' sortable start key and an optional description. The rows are written to _thisOutputData and
    ''' then sorted.
    ''' </summary>
    Private Sub processTCLpages(ByVal searchStr As String, ByVal _thisChannelName As String, Optional ByVal shallIdownloadTCLDescriptions As Boolean = False)
        'little bit of explanation is required here!
        'after the TCL pages are downloaded / obtained (believe it or not I don't download them directly from the xcn site : ) ) 
        Dim i As Integer
        Dim j As Integer
        Dim checkStr As String
        Dim _descriptionURL As String
        Dim k As Integer
        Dim _dataCount As Integer
        ReDim _thisOutputData(2, 100)

        _dataCount = 0
        For i = 0 To 50

            If _dpi(0, i) <> Nothing Then
                If _dpi(0, i).StartsWith("http://www.telstraclear.co.nz/residential/inhome/homemedia/tvg-gridacross-base.cfm?c=all&f=12&v=ga&d=") Then
                    ' The loop stops one short of the recorded end index, so _dp(j + 1) stays
                    ' within the page's range.
                    For j = CInt(_dpi(1, i)) To _dpi(2, i) - 1
                        If _dp(j).StartsWith("onmouseover=") And _dp(j + 1).StartsWith("onClick=") And _dp(j).Contains("<b>" & searchStr & "</b>") Then
                            checkStr = Mid(_dp(j), InStr(_dp(j), "<b>") + 3, 9999)
                            '                            <b>Fri 03:30am
                            _thisOutputData(0, _dataCount) = Mid(checkStr, 1, InStr(checkStr, "</b>") - 2)
                            checkStr = Mid(checkStr, InStr(checkStr, "<b>") + 3, 9999)
                            checkStr = Mid(checkStr, InStr(checkStr, "<b>") + 3, 9999)
                            ' Two further <b> tags are skipped. The time is the text before the
                            ' first "-" with colons removed, for example "03:30am" becomes
                            ' "0330am".
                            checkStr = Mid(checkStr, 1, InStr(checkStr, "-") - 1).Replace(":", "")

                            If checkStr.EndsWith("pm") Then
                                ' Val stops at the first letter. "01:30pm" gives 130 + 1200 =
                                ' 1330, and "12:30pm" gives 2430, which the next check brings back
                                ' to 1230. For am times, Mod 1200 turns "12:15am" into 15.
                                k = (Val(checkStr) + 1200)
                            Else
                                k = (Val(checkStr)) Mod 1200
                            End If
                            If k >= 2400 Then
                                k = k - 1200
                            End If
                            checkStr = CStr(k)
                            ' Each later check overwrites the earlier one, so the result always
                            ' has four digits. For example, k = 5 ends as "0005".
                            If k < 1000 Then
                                checkStr = "0" & CStr(k)
                            End If
                            If k < 100 Then
                                checkStr = "00" & CStr(k)
                            End If
                            If k < 10 Then
                                checkStr = "000" & CStr(k)
                            End If
                            If k = 0 Then
                                checkStr = "0000"
                            End If
                            _thisOutputData(1, _dataCount) = checkStr

                            checkStr = Mid(_dp(j + 1), InStr(_dp(j + 1), "ds=") + 3, 9999)
                            ' The date is taken from the ds= value up to "&st=", with dashes
                            ' removed. "YYYY-MM-DD" becomes "YYYYMMDD", giving a key of the form
                            ' YYYYMMDDHHMM.
                            checkStr = Mid(checkStr, 1, InStr(checkStr, "&st=") - 1).Replace("-", "")
                            _thisOutputData(1, _dataCount) = checkStr & _thisOutputData(1, _dataCount)

                            If shallIdownloadTCLDescriptions Then
                                ' When descriptions are wanted, the info page address is taken
                                ' from the onClick line, starting at character 24 and ending
                                ' before "','info'". Each matching programme then costs one extra
                                ' download.
                                checkStr = Mid(_dp(j + 1), 24, InStr(_dp(j + 1), "','info'") - 24)
                                _descriptionURL = "http://www.telstraclear.co.nz/residential/inhome/homemedia/" & checkStr
                                downloadPage(_descriptionURL)
                                _thisOutputData(2, _dataCount) = replaceNaughtyCharacters(downloadURLpageData(59).Replace("<br>", ""))
                            Else
                                _thisOutputData(2, _dataCount) = ""
                            End If
                            _dataCount = _dataCount + 1


                            ' There are three rows, so Length / 3 is the column count. The array
                            ' starts with 101 columns and grows by 100 once fewer than 10 are
                            ' spare: it becomes (2, 192) when _dataCount reaches 92.
                            If _thisOutputData.Length / 3 - 10 < _dataCount Then

                                ReDim Preserve _thisOutputData(2, _dataCount + 100)
                            End If
                        End If
                    Next j
                End If
            End If
        Next i
        ' No matches logs an error and, with writeFlags set, appends the channel name to
        ' noDataFound.txt. One to eight matches only logs a warning.
        If _dataCount = 0 Then
            createTaskToPass("1", "ERROR: No data found for channel: " & _thisChannelName, "")
            If _writeFlags Then
                FileOpen(2, "noDataFound.txt", OpenMode.Append)
                PrintLine(2, _thisChannelName)
                FileClose(2)
            End If
        End If
        If _dataCount < 9 And _dataCount > 0 Then
            createTaskToPass("1", "WARNING: Low on data for channel: " & _thisChannelName, "")
        End If
        sort_thisOutputData()
    End Sub

    ''' <summary>
    ''' Matches lines starting with &lt;programme channel="searchStr" that are followed directly by
    ''' a &lt;title&gt; line. The start key is the 12 characters after start=", the same
    ''' YYYYMMDDHHMM shape the TCL processor builds.
    ''' </summary>
    Private Sub processXCNpages(ByVal searchStr As String, ByVal _thisChannelName As String)
        'little bit of explanation is required here!
        'after the XCN pages are downloaded / obtained (believe it or not I don't download them directly from the xcn site : ) ) 
        'process them

        Dim i As Integer
        Dim j As Integer
        Dim _dataCount As Integer
        _dataCount = 0

        'process TCL + more easy then XCN
        ReDim _thisOutputData(2, 100)

        For i = 0 To 50

            If _dpi(0, i) <> Nothing Then
                If _dpi(0, i).StartsWith("http://download.xmltv.co.nz/?archive=none&icons=large&links=xmltv&provider=freeview&channels") Then
                    For j = CInt(_dpi(1, i)) To _dpi(2, i) - 1
                        If _dp(j).StartsWith("<programme channel=""" & searchStr & """") And _dp(j + 1).StartsWith("<title>") Then
                            ' The length minus 15 strips "<title>" (7 characters) and "</title>"
                            ' (8 characters). The lines must have no leading whitespace for
                            ' StartsWith to match.
                            _thisOutputData(0, _dataCount) = replaceNaughtyCharacters(Mid(_dp(j + 1), 8, _dp(j + 1).Length - 15))
                            _thisOutputData(1, _dataCount) = Mid(_dp(j), InStr(_dp(j), "start=") + 7, 12)
                            If _dp(j + 2).StartsWith("<desc>") Then
                                ' The length minus 13 strips "<desc>" (6 characters) and "</desc>"
                                ' (7 characters).
                                _thisOutputData(2, _dataCount) = replaceNaughtyCharacters(Mid(_dp(j + 2), 7, _dp(j + 2).Length - 13))
                            Else
                                _thisOutputData(2, _dataCount) = ""
                            End If
                            _dataCount = _dataCount + 1

                            If _thisOutputData.Length / 3 - 10 < _dataCount Then

                                ReDim Preserve _thisOutputData(2, _dataCount + 100)
                            End If
                        End If
                    Next j
                End If
            End If
        Next i
        If _dataCount = 0 Then
            createTaskToPass("1", "ERROR: No data found for channel: " & _thisChannelName, "")
            If _writeFlags Then
                FileOpen(2, "noDataFound.txt", OpenMode.Append)
                PrintLine(2, _thisChannelName)
                FileClose(2)
            End If
        End If
        If _dataCount < 9 And _dataCount > 0 Then
            createTaskToPass("1", "WARNING: Low on data for channel: " & _thisChannelName, "")
        End If
        sort_thisOutputData()
    End Sub

    ''' <summary>
    ''' Finds the channel id from the line before the matching display-name line. It then collects
    ''' every programme line carrying that id, reading the title one line after it, the start two
    ''' lines before and the description two lines after.
    ''' </summary>
    Private Sub processFreeviewPages(ByVal searchStr As String, ByVal _thisChannelName As String)
        'little bit of explanation is required here!
        'after the TCL pages are downloaded / obtained (believe it or not I don't download them directly from the xcn site : ) ) 
        'process them
        'really xml processing would be easier but doing it is this way as well is true.
        'this also allows easy change of processing without messing around with xml files

        Dim i As Integer
        Dim checkStr As String
        Dim _dataCount As Integer
        Dim freeview_dpiStart As Integer
        Dim freeview_dpiEnd As Integer
        _dataCount = 0

        'process TCL + more easy then XCN
        ReDim _thisOutputData(2, 1000)
        'find freeview sections in files
        For i = 0 To 50
            ' If several rows match, the last one wins. With no match, both bounds stay 0 and only
            ' _dp(0) is scanned.
            If _dpi(0, i) = "http://guide-data.example/EPGC.xml" Then
                freeview_dpiStart = CInt(_dpi(1, i))
                freeview_dpiEnd = CInt(_dpi(2, i))
            End If
        Next
        ' If no display name matches, checkStr keeps this initial value and the second scan
        ' collects only lines that contain it.
        checkStr = "qazxsw"
        'search for display name s section
        For i = freeview_dpiStart To freeview_dpiEnd
            If _dp(i).Contains("<display-name>" & searchStr & "</display-name>") Then
                'have found the display name 
                checkStr = "channel=""" & _dp(i - 1).Replace("id=", "").Replace("""", "").Replace(" ", "").Replace(">", "") & """>"
                i = freeview_dpiEnd
            End If
        Next
        'now have the id for that channel search for it screaming through the file
        For i = freeview_dpiStart To freeview_dpiEnd
            If _dp(i).Contains(checkStr) Then
                'found the channel id - get the data
                _thisOutputData(0, _dataCount) = _dp(i + 1).Replace("<title>", "").Replace("</title>", "").Trim()
                ' For example, start="YYYYMMDDHHMM00 +1200" becomes YYYYMMDDHHMM. Offsets other
                ' than +1300 and +1200 are left in the key.
                _thisOutputData(1, _dataCount) = _dp(i - 2).Replace("start=""", "").Replace("00 +1300""", "").Replace("00 +1200""", "").Trim()
                _thisOutputData(2, _dataCount) = _dp(i + 2).Replace("<desc>", "").Replace("</desc>", "").Trim()
                ' Unlike the other processors, this array is not grown, so one channel can hold at
                ' most 1001 entries.
                _dataCount = _dataCount + 1
            End If
        Next
        If _dataCount = 0 Then
            createTaskToPass("1", "ERROR: No data found for channel: " & _thisChannelName, "")
            If _writeFlags Then
                FileOpen(2, "noDataFound.txt", OpenMode.Append)
                PrintLine(2, _thisChannelName)
                FileClose(2)
            End If
        End If
        If _dataCount < 9 And _dataCount > 0 Then
            createTaskToPass("1", "WARNING: Low on data for channel: " & _thisChannelName, "")
        End If
        sort_thisOutputData()
    End Sub

    ''' <summary>
    ''' A Nothing or empty input returns "". Otherwise a few percent codes are decoded, %2B becomes
    ''' "and", \' and &amp;#039; are removed, a right single quote becomes an apostrophe, and
    ''' trailing spaces are trimmed.
    ''' </summary>
    Public Function replaceNaughtyCharacters(ByVal dataIn As String)
        If dataIn = Nothing Then
            dataIn = ""
        Else
            dataIn = dataIn.Replace("%20", " ").Replace("%29", ")").Replace("%28", "(").Replace("%3A", ":").Replace("%2B", "and").Replace("\'", "").Replace("&#039;", "").Replace("’", "'")
            Do Until Not dataIn.EndsWith(" ")
                dataIn = Mid(dataIn, 1, dataIn.Length - 1)
            Loop
        End If
        Return dataIn
    End Function

    ''' <summary>
    ''' Bubble-sorts the columns of _thisOutputData by the key in row 1, repeating passes until one
    ''' makes no swap. Keys are equal-length digit strings, so string order matches time order.
    ''' </summary>
    Private Sub sort_thisOutputData()
        'sort outputData by time!
        'dodgy sort - mind you probably faster than any other way. 
        Dim sortRequired As Boolean
        Dim temp(2) As String
        sortRequired = True
        Do Until sortRequired = False
            sortRequired = False
            For i = 0 To _thisOutputData.Length / 3 - 2
                ' Filled columns are contiguous from index 0, so the first empty key ends the
                ' pass. Setting i beyond the bound stops the For loop.
                If _thisOutputData(1, i + 1) = Nothing Then
                    i = _thisOutputData.Length / 3
                Else
                    If _thisOutputData(1, i) > _thisOutputData(1, i + 1) Then
                        sortRequired = True
                        temp(0) = _thisOutputData(0, i)
                        temp(1) = _thisOutputData(1, i)
                        temp(2) = _thisOutputData(2, i)

                        _thisOutputData(0, i) = _thisOutputData(0, i + 1)
                        _thisOutputData(1, i) = _thisOutputData(1, i + 1)
                        _thisOutputData(2, i) = _thisOutputData(2, i + 1)

                        _thisOutputData(0, i + 1) = temp(0)
                        _thisOutputData(1, i + 1) = temp(1)
                        _thisOutputData(2, i + 1) = temp(2)
                    End If
                End If
            Next
        Loop

    End Sub

    ''' <summary>
    ''' Each programme's stop time is the next programme's start, so the data must already be
    ''' sorted. The last programme has no successor and is dropped: keys A, B and C give two
    ''' entries, A–B and B–C.
    ''' </summary>
    Private Sub integrate_thisOutputData(ByVal _thisID As String)
        'used to get the output data from the channel being processed and integrating it into the complete output data for all channels
        Dim i As Integer
        For i = 0 To _thisOutputData.Length / 3 - 2
            If _thisOutputData(1, i) <> Nothing And _thisOutputData(1, i + 1) <> Nothing Then
                _outputData(0, _outputDataCount) = _thisID
                _outputData(1, _outputDataCount) = _thisOutputData(0, i)
                _outputData(2, _outputDataCount) = _thisOutputData(1, i)
                _outputData(3, _outputDataCount) = _thisOutputData(1, i + 1)
                _outputData(4, _outputDataCount) = _thisOutputData(2, i)
                _outputDataCount = _outputDataCount + 1
                ' _outputData has five rows and grows by 100 columns once fewer than 10 are spare.
                If _outputData.Length / 5 - 10 < _outputDataCount Then
                    ReDim Preserve _outputData(4, _outputDataCount + 100)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Queues one message for PassVarsTimer in the first empty slot of 101, tagging it with a
    ''' sequence number one above _messagesProcessed. Slots cleared to Nothing compare equal to ""
    ''' and are reused. If every slot is full the message is lost, but the counter still advances.
    ''' </summary>
    Private Sub createTaskToPass(ByVal task As String, ByVal data1 As String, ByVal data2 As String)
        Dim i As Integer = 0
        For i = 0 To 100
            If _passVars(0, i) = "" Then
                _passVars(0, i) = _messagesProcessed + 1
                _passVars(1, i) = task
                _passVars(2, i) = data1
                _passVars(3, i) = data2
                i = 101
            End If
        Next i
        _messagesProcessed = _messagesProcessed + 1
    End Sub

    ''' <summary>
    ''' Handles at most one message per tick, in sequence order. If the next number is not found
    ''' because its message was lost, _task stays empty and that number is skipped.
    ''' </summary>
    Private Sub PassVarsTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PassVarsTimer.Tick
        Dim _task As String
        Dim _data1 As String
        Dim _data2 As String
        Dim i As Integer
        _task = ""
        _data1 = ""
        _data2 = ""
        If _messagesCurrent < _messagesProcessed Then
            _messagesCurrent = _messagesCurrent + 1
            For i = 0 To 100
                If _passVars(0, i) = _messagesCurrent Then
                    _task = _passVars(1, i)
                    _data1 = _passVars(2, i)
                    _data2 = _passVars(3, i)
                    _passVars(0, i) = Nothing
                End If
            Next i
        End If

        If _task <> "" Then
            'handle display data from background worker
            Select Case _task
                Case "1"
                    writeLogInfo(_data1)
                Case "2"
                    overWriteLogInfo(_data1, _data2)
                Case "3"
                    'error exit
                    overWriteLogInfo(_data1, _data2)
                    ' Clears the downloaded pages, the _dpi index and the Freeview flag, so the
                    ' next Start downloads everything again instead of reusing pages recorded in
                    ' this run.
                    ReDim _dp(100000)
                    _dpcount = 0
                    ReDim _dpi(2, 50)
                    _dpicount = 0
                    _stopProcessing = False
                    _freeviewProcessed = False
                    ConfigButton.Enabled = True
                    StartNowButton.Enabled = True

                Case "90"
                    'message are sent after it has finished so need to download new
                    writeLogInfo(_data1)
                    ' Gives 120 ticks before the form closes. Pressing Start Now or Config
                    ' disables CountdownTimer2 and keeps the form open.
                    CountdownCount = 120
                    CountdownTimer2.Enabled = True
                    ConfigButton.Enabled = True
                    StartNowButton.Enabled = True

            End Select
        End If
    End Sub

End Class
