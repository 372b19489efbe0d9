' Stand-in for the servers the program talks to and that can't be had here: the download site
' (downloadURL: STSconfig.php and the update files), the TCL grid and detail pages, the XCN feed
' and the Freeview EPGC.xml. The program reaches it as its HTTP proxy, so each request carries the
' full URL, and it answers by host, file name and query. The guide pages are made from listings.xml,
' dated from the request; the download site's files come from the site folder.
' Usage: mono StandInSite.exe PORT SITEFOLDER
Module StandInSite
    Dim siteFolder As String
    Dim listings As New XmlDocument

    Sub Main(ByVal args() As String)
        siteFolder = args(1)
        listings.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "listings.xml"))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() answer(client))
        Loop
    End Sub

    Sub answer(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim url As New Uri(reader.ReadLine().Split(" "c)(1))
            Do Until reader.ReadLine() = ""
            Loop
            Dim body As Byte() = Nothing
            Dim name As String = Path.GetFileName(url.AbsolutePath)
            If name = "STSconfig.php" Then
                body = siteFile("filesizes.txt")
            ElseIf name = "tvg-gridacross-base.cfm" Then
                body = Encoding.UTF8.GetBytes(tclGrid(param(url, "d"), param(url, "h")))
            ElseIf name = "tvg-detail.cfm" Then
                body = Encoding.UTF8.GetBytes(tclDetail(param(url, "st"), param(url, "c")))
            ElseIf name = "EPGC.xml" Then
                body = Encoding.UTF8.GetBytes(freeview())
            ElseIf url.Host = "download.xmltv.co.nz" Then
                body = Encoding.UTF8.GetBytes(xcn())
            ElseIf name <> "" Then
                body = siteFile(name)
            End If
            Dim head As String = If(body Is Nothing, "HTTP/1.1 404 Not Found", "HTTP/1.1 200 OK") & vbCrLf &
                "Content-Length: " & If(body Is Nothing, 0, body.Length) & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
            stream.Write(Encoding.ASCII.GetBytes(head), 0, head.Length)
            If body IsNot Nothing Then stream.Write(body, 0, body.Length)
        End Using
    End Sub

    Function siteFile(ByVal name As String) As Byte()
        If Not File.Exists(Path.Combine(siteFolder, name)) Then Return Nothing
        Return File.ReadAllBytes(Path.Combine(siteFolder, name))
    End Function

    Function param(ByVal url As Uri, ByVal key As String) As String
        For Each pair As String In url.Query.TrimStart("?"c).Split("&"c)
            If pair.StartsWith(key & "=") Then Return Uri.UnescapeDataString(pair.Substring(key.Length + 1))
        Next
        Return ""
    End Function

    ' A programme's start and end on the given day; an end before the start is on the next day.
    Function times(ByVal day As Date, ByVal programme As XmlElement) As Date()
        Dim start As Date = day + TimeSpan.Parse(programme.GetAttribute("start"))
        Dim [end] As Date = day + TimeSpan.Parse(programme.GetAttribute("end"))
        If [end] <= start Then [end] = [end].AddDays(1)
        Return {start, [end]}
    End Function

    Function twelveHour(ByVal time As Date) As String
        Return time.ToString("hh:mmtt", Globalization.CultureInfo.InvariantCulture).ToLower()
    End Function

    ' The grid of one half of a day (h=0 the morning, h=12 the afternoon) for all channels: a
    ' page head, then for each programme its onmouseover line and the onClick line to its detail page.
    Function tclGrid(ByVal dateText As String, ByVal half As String) As String
        Dim day As Date = If(dateText = "", Date.Today, Date.ParseExact(dateText, "yyyy-MM-dd", Nothing))
        Dim page As New StringBuilder("<html>" & vbLf & "<head>" & vbLf & "<title>TV Guide - Grid</title>" & vbLf & "</head>" & vbLf & "<body>" & vbLf)
        For n As Integer = 1 To 16
            page.Append("<div class=""nav"">" & n & "</div>" & vbLf)
        Next
        page.Append("<table class=""grid"">" & vbLf)
        For Each channel As XmlElement In listings.SelectNodes("/listings/channel")
            For Each programme As XmlElement In channel.SelectNodes("programme")
                Dim slot As Date() = times(day, programme)
                If (slot(0).Hour < 12) = (half <> "12") Then
                    page.Append("<td class=""prog""" & vbLf)
                    page.Append(vbTab & "onmouseover=""return overlib('<b>" & programme.GetAttribute("title") & " </b><br><b>" & channel.GetAttribute("tcl") & "</b><br><b>" & twelveHour(slot(0)) & "-" & twelveHour(slot(1)) & "</b>');""" & vbLf)
                    page.Append(vbTab & "onClick=""javascript:w('tvg-detail.cfm?ds=" & day.ToString("yyyy-MM-dd") & "&st=" & slot(0).ToString("HHmm") & "&c=" & Uri.EscapeDataString(channel.GetAttribute("tcl")) & "','info');"">" & programme.GetAttribute("title") & "</td>" & vbLf)
                End If
            Next
        Next
        Return page.Append("</table>" & vbLf & "</body>" & vbLf & "</html>" & vbLf).ToString()
    End Function

    ' A programme's detail page: its description on the 60th line.
    Function tclDetail(ByVal startText As String, ByVal tclName As String) As String
        Dim page As New StringBuilder()
        For n As Integer = 1 To 59
            page.Append("<div class=""detail"">" & n & "</div>" & vbLf)
        Next
        For Each programme As XmlElement In listings.SelectNodes("/listings/channel[@tcl='" & tclName & "']/programme")
            If programme.GetAttribute("start").Replace(":", "") = startText Then page.Append(programme.GetAttribute("desc") & "<br>" & vbLf)
        Next
        Return page.ToString()
    End Function

    ' The XCN feed: the channel ids, then the programmes.
    Function xcn() As String
        Return guide(Function(channel) "  <channel id=""" & channel.GetAttribute("xcn") & """>" & vbLf & "    <display-name>" & channel.GetAttribute("tcl") & "</display-name>" & vbLf & "  </channel>" & vbLf,
                     Function(channel, programme, slot) "  <programme channel=""" & channel.GetAttribute("xcn") & """ start=""" & slot(0).ToString("yyyyMMddHHmmss") & " +1300"" stop=""" & slot(1).ToString("yyyyMMddHHmmss") & " +1300"">" & vbLf &
                         "    <title>" & programme.GetAttribute("title") & "</title>" & vbLf & "    <desc>" & programme.GetAttribute("desc") & "</desc>" & vbLf & "  </programme>" & vbLf)
    End Function

    ' EPGC.xml: each attribute on a line of its own.
    Function freeview() As String
        Return guide(Function(channel) "<channel" & vbLf & "id=""" & channel.GetAttribute("id") & """>" & vbLf & "<display-name>" & channel.GetAttribute("freeview") & "</display-name>" & vbLf & "</channel>" & vbLf,
                     Function(channel, programme, slot) "<programme" & vbLf & "start=""" & slot(0).ToString("yyyyMMddHHmm") & "00 +1300""" & vbLf & "stop=""" & slot(1).ToString("yyyyMMddHHmm") & "00 +1300""" & vbLf & "channel=""" & channel.GetAttribute("id") & """>" & vbLf &
                         "<title>" & programme.GetAttribute("title") & "</title>" & vbLf & "<desc>" & programme.GetAttribute("desc") & "</desc>" & vbLf & "</programme>" & vbLf)
    End Function

    ' An XML guide: each channel's lines, then each channel's programmes for today and the six days after.
    Function guide(ByVal channelLines As Func(Of XmlElement, String), ByVal programmeLines As Func(Of XmlElement, XmlElement, Date(), String)) As String
        Dim page As New StringBuilder("<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<tv>" & vbLf)
        For Each channel As XmlElement In listings.SelectNodes("/listings/channel")
            page.Append(channelLines(channel))
        Next
        For Each channel As XmlElement In listings.SelectNodes("/listings/channel")
            For d As Integer = 0 To 6
                For Each programme As XmlElement In channel.SelectNodes("programme")
                    page.Append(programmeLines(channel, programme, times(Date.Today.AddDays(d), programme)))
                Next
            Next
        Next
        Return page.Append("</tv>" & vbLf).ToString()
    End Function
End Module
