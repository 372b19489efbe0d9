' Holds program-wide shared state as public module fields, along with download helpers that fill
' that state. downloadPage fetches a URL as UTF-8 text and splits it into lines without tabs or
' leading spaces. It stores them in downloadURLpageData, sets webpageLineCount, and ends the data
' with a "<--Stop-->" entry that callers loop until. downloadBinaryPage copies a URL's content
' into a file and reports the outcome through downloadSuccessful. checkForDuplicates reads
' channelInfo and builds a " || "-separated message listing empty or repeated channel names and
' IDs.
Imports System.Text
Imports System.Environment
Imports System.IO


Module publicVars
    ''' <summary>
    ''' Starts with one element; downloadPage reallocates it before filling, and readers stop at the
    ''' "&lt;--Stop--&gt;" entry rather than at the array bound.
    ''' </summary>
    Public downloadURLpageData(0) As String

    ''' <summary>
    ''' Number of lines the last downloadPage stored, which is also the index where it placed the
    ''' end marker.
    ''' </summary>
    Public webpageLineCount As Integer

    Public didPageDownload As Boolean
    Public pageToView As String

    Public STSversion As String = "1.1.3"
    Public downloadURL As String = "http://epg-download.example/"
    Public downloadSuccessful As Boolean

    Public [type] As String = ""

    Public noOfDays As Integer = 5
    ''' <summary>
    ''' Six rows per channel, so checkForDuplicates takes Length / 6 as the channel count, reading
    ''' row 0 as the name and row 4 as the ID; for example, channelInfo(5, 2) has 18 elements, which
    ''' gives 3 channels.
    ''' </summary>
    Public channelInfo(5, 0) As String

    Public _thisProgramName As String = System.Reflection.Assembly.GetExecutingAssembly.Location
    Public _thisProgramLocation As String
    Public _configFile As String
    Public _executeProgram As Boolean = False
    Public totalRemaingTries As Integer = 0
    Public logLevel As Integer = 3
    Public destinationUpdater As String = GetEnvironmentVariable("temp") & "\STSupdater.exe"
    Public CountdownCount As Integer = 60
    Public shallIshowConfig As Boolean = True
    Public currentSelectedChannel As String
    Public newItemSelected As Boolean = False

    '####### Variables to be of the entire program, to be initialised once and only once

    'holding Data #####################################################################################################################################################################################################
    Public _dp(100000) As String
    Public _dpcount As Integer = 0

    'holding meta data about _dp table #################################################################################################################################################################################
    Public _dpi(2, 50) As String
    Public _dpicount As Integer = 0

    '###################################################################################################################################################################################################################
    Public _passVars(3, 100) As String '' Data coming in to be processed #############################################################################################################################################
    Public _messagesCurrent As Integer = 0
    Public _messagesProcessed As Integer = 0

    Public _outputData(4, 0) As String '(type,Dirty line,sanitised line,Database name,SubType of this dirty line)
    Public _outputDataCount As Integer = 0
    Public _stopProcessing As Boolean = False

    Public _pcName As String
    Public _thisOutputData(2, 100) As String '(database name,values for this database) ############################################################################################################################
    Public _writeFlags As Boolean = False
    Public _freeviewProcessed As Boolean = False


    Sub downloadPage(ByVal url As String) ''part of the down load and process functions.
        ''URL FORMAT ='"http://www.telstraclear.co.nz/residential/inhome/digital-tv/tvg-gridacross-base.cfm"

        webpageLineCount = 0
        ' ReDim without Preserve discards the previous page, leaving room for 100001 entries
        ' including the end marker.
        ReDim downloadURLpageData(100000)
        Dim lineBreak, Bulk, splitString As String
        Bulk = ""

        Dim myWebRequest As System.Net.WebRequest
        Dim myWebResponse As System.Net.WebResponse = Nothing
        Try
            Dim myResponseStream As Stream

            Dim myStreamReader As StreamReader

            '// Open Web Site Connection
            Try
                ' Set before the attempt so that only the Catch below can clear it; the code after
                ' the outer Try relies on it to decide whether leftover text is kept.
                didPageDownload = True
                myWebRequest = System.Net.WebRequest.Create(url)
                myWebResponse = myWebRequest.GetResponse()
                myResponseStream = myWebResponse.GetResponseStream
                Dim e As Encoding = System.Text.Encoding.GetEncoding("utf-8")
                myStreamReader = New StreamReader(myResponseStream, e)

                Dim b(1024) As [Char]
                Dim bytesRead As Integer = myStreamReader.Read(b, 0, 1024)

                Bulk = ""
                While (bytesRead > 0)
                    Dim u As Integer
                    ' Bulk carries the unfinished tail of the previous chunk, so a line split
                    ' across two 1024-char reads is rejoined before it is cut.
                    Bulk = Bulk & New [String](b, 0, bytesRead)

                    ' The break type is chosen again for each chunk: any CRLF in the buffer means
                    ' splitting on CRLF, with u = 1 to skip the LF. For example, "ab" CR LF "cd"
                    ' gives InStr = 3, the line "ab", and Right of length 6 - 3 - 1 = 2, which is
                    ' "cd".
                    If (InStr(Bulk, vbCrLf) > 0) Then
                        lineBreak = vbCrLf
                        u = 1
                    Else
                        lineBreak = vbLf
                        u = 0
                    End If

                    'and then take out the tabs and replace with spaces.
                    Do While InStr(Bulk, vbTab) > 0 ''Loop for all the tabs
                        ' Each pass swaps the first tab for one space; for "a" TAB "b", InStr is
                        ' 2, so Left 1 gives "a", a space is added, then Right 3 - 2 = 1 gives
                        ' "b".
                        Bulk = Microsoft.VisualBasic.Left(Bulk, InStr(Bulk, vbTab) - 1) & " " & Microsoft.VisualBasic.Right(Bulk, Microsoft.VisualBasic.Len(Bulk) - InStr(Bulk, vbTab))
                    Loop

                    Do While InStr(Bulk, lineBreak) > 0
                        ' Leading spaces are removed before each cut, so stored lines never start
                        ' with a space, though trailing spaces remain.
                        Do While Microsoft.VisualBasic.Left(Bulk, 1) = " " ''Loop for all the spaces
                            Bulk = Microsoft.VisualBasic.Right(Bulk, Microsoft.VisualBasic.Len(Bulk) - 1)
                        Loop

                        splitString = Microsoft.VisualBasic.Left(Bulk, InStr(Bulk, lineBreak) - 1)
                        Bulk = Microsoft.VisualBasic.Right(Bulk, Microsoft.VisualBasic.Len(Bulk) - InStr(Bulk, lineBreak) - u)

                        ' Empty lines are not stored, so array indices count only non-blank lines,
                        ' not the source's line numbers.
                        If splitString <> "" Then
                            downloadURLpageData(webpageLineCount) = splitString
                            webpageLineCount = webpageLineCount + 1
                        End If

                    Loop

                    bytesRead = myStreamReader.Read(b, 0, 1024)

                End While

            Catch ex As Exception
                ' An exception here also stops further reading; lines already stored stay in the
                ' array, and index 0 is overwritten with this text.
                downloadURLpageData(0) = "Error: The request URI could not be found or was malformed trying to get page"
                didPageDownload = False
            End Try
        Finally
            ' Closing the response in the outer Finally also runs when the inner Catch has already
            ' handled a failure.
            If myWebResponse IsNot Nothing Then
                myWebResponse.Close()
            End If
        End Try
        ' A page with no line break at all is kept as one line, but only when it is over 2000
        ' chars. Shorter ones yield no lines. After other lines, text past the last break is the
        ' last line.
        If (didPageDownload And webpageLineCount = 0 And Microsoft.VisualBasic.Len(Bulk) > 2000) Then
            downloadURLpageData(0) = Bulk
            webpageLineCount = webpageLineCount + 1
        ElseIf (didPageDownload And webpageLineCount > 0 And Microsoft.VisualBasic.LTrim(Bulk) <> "") Then
            downloadURLpageData(webpageLineCount) = Microsoft.VisualBasic.LTrim(Bulk)
            webpageLineCount = webpageLineCount + 1
        End If
        ' Written even after a failure; when nothing was stored the count is 0, so the marker goes
        ' at index 0, where the error text was placed.
        downloadURLpageData(webpageLineCount) = "<--Stop-->"
    End Sub
    ''' <summary>
    ''' downloadSuccessful starts true and is cleared by any exception during the transfer or by a
    ''' size mismatch afterwards.
    ''' </summary>
    Sub downloadBinaryPage(ByVal url As String, ByVal fileName As String, Optional ByVal expectedSize As Integer = -1)
        downloadSuccessful = True
        ''URL FORMAT ='"http://www.telstraclear.co.nz/residential/inhome/digital-tv/tvg-gridacross-base.cfm"
        Dim FInfo As FileInfo

        ' Any existing file is removed first, so the file left afterwards holds only this
        ' download's content.
        If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)
        If Not System.IO.File.Exists(fileName) Then
            Dim bytesRead As Integer

            Dim myWebRequest As System.Net.WebRequest
            Dim myWebResponse As System.Net.WebResponse = Nothing
            Dim fileOut As StreamWriter = Nothing

            Try

                If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

                ' Written with the encoding the response is read with below, so each byte comes back as it was.
                fileOut = New StreamWriter(fileName, False, System.Text.Encoding.GetEncoding(1252))

                Dim myResponseStream As Stream

                Dim myStreamReader As StreamReader

                '// Open Web Site Connection
                myWebRequest = System.Net.WebRequest.Create(url)
                myWebResponse = myWebRequest.GetResponse()
                myResponseStream = myWebResponse.GetResponseStream
                Dim e As Encoding = System.Text.Encoding.GetEncoding(1252)
                myStreamReader = New StreamReader(myResponseStream, e)

                Dim b(1024) As [Char]
                '// Read Web site HTML instruction into byte array.
                bytesRead = myStreamReader.Read(b, 0, 1024)

                While (bytesRead > 0)
                    fileOut.Write(New [String](b, 0, bytesRead))

                    bytesRead = myStreamReader.Read(b, 0, 1024)
                End While

            Catch ex As Exception
                downloadSuccessful = False
            Finally
                If myWebResponse IsNot Nothing Then
                    myWebResponse.Close()
                End If
            End Try

            ' Runs after failures too, so the file is closed and a partial file may remain.
            If fileOut IsNot Nothing Then fileOut.Close()

            FInfo = New FileInfo(fileName)

            ' The default -1 skips the size check; with expectedSize 5000 and a 4990-byte file,
            ' the call is marked as failed even if no exception occurred.
            If expectedSize > -1 And FInfo.Length <> expectedSize Then
                downloadSuccessful = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns an empty string when every channel has a name and an ID and no name or ID repeats.
    ''' </summary>
    Function checkForDuplicates()
        Dim returnString As String = ""

        ' Length / 6 is floating division, which is exact here because the first dimension always
        ' has six rows.
        For i As Integer = 0 To channelInfo.Length / 6 - 1

            If channelInfo(0, i) = "" Then returnString = returnString & "Channel Name should not be empty || "
            If channelInfo(4, i) = "" Then returnString = returnString & "Channel: " & channelInfo(0, i) & ", ID should not be empty || "

            ' Starting u at i + 1 compares each pair once; three channels all named A produce
            ' three messages, for the pairs (0,1), (0,2) and (1,2).
            For u As Integer = i + 1 To channelInfo.Length / 6 - 1
                If channelInfo(0, i) = channelInfo(0, u) Then returnString = returnString & "Found duplicate channel name: " & channelInfo(0, i) & " || "
                ' Two channels that both have an empty ID also match here, so they are reported as
                ' duplicates as well as empty.
                If channelInfo(4, i) = channelInfo(4, u) Then returnString = returnString & "Found duplicate ID's on channel Name's: " & channelInfo(0, i) & " and " & channelInfo(0, u) & " || "
            Next
        Next
        Return returnString
    End Function

End Module
