' Runs the program's main window in the test process as STSnzXML.exe does: settings in
' STSconfig.xml beside the exe, a working folder of its own, the stand-in site as the HTTP proxy
' (run.sh starts it, with SITE naming its site folder).
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected ReadOnly Site As String = Environment.GetEnvironmentVariable("SITE")
    Protected ReadOnly Temp As String = Environment.GetEnvironmentVariable("temp")
    Protected ReadOnly ExeFolder As String = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)
    Protected ReadOnly Today As String = Date.Today.ToString("yyyyMMdd")
    Protected ReadOnly Tomorrow As String = Date.Today.AddDays(1).ToString("yyyyMMdd")
    Protected Form As MainForm

    Sub New()
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Sub

    ' Each channel "name|provider|search string|id|icon", in use unless a sixth field follows.
    Protected Shared Function Settings(ByVal days As Integer, ByVal writeFlags As Boolean, ByVal ParamArray channels() As String) As String
        Dim xml As String = "<tv><config><type>GBPVR</type><defaultDays>" & days & "</defaultDays>" & If(writeFlags, "<writeFlags />", "") & "</config>"
        For Each channel As String In channels
            Dim f() As String = channel.Split("|"c)
            xml &= "<channel><channel-name>" & f(0) & "</channel-name>" & If(f.Length > 5, "", "<use />") & "<provider>" & f(1) & "</provider><search-string>" & f(2) & "</search-string><id>" & f(3) & "</id><icon>" & f(4) & "</icon></channel>"
        Next
        Return xml & "</tv>"
    End Function

    ' Starts the main window as a new process would: the module's variables as they begin, the
    ' settings file (none when Nothing), the start timer's first tick, its log lines shown.
    Protected Sub Start(ByVal config As String)
        Dispose()
        ReDim _passVars(3, 100)
        _messagesCurrent = 0
        _messagesProcessed = 0
        ReDim _dp(100000)
        _dpcount = 0
        ReDim _dpi(2, 50)
        _dpicount = 0
        ReDim _outputData(4, 0)
        _outputDataCount = 0
        _stopProcessing = False
        _freeviewProcessed = False
        _writeFlags = False
        shallIshowConfig = True
        CountdownCount = 60
        File.Delete(Path.Combine(ExeFolder, "STSconfig.xml"))
        If config IsNot Nothing Then File.WriteAllText(Path.Combine(ExeFolder, "STSconfig.xml"), config)
        Form = New MainForm
        Form.PassVarsTimer.Interval = 10
        Form.StartTimer.Interval = 10
        Form.Show()
        ' Load enables the start timer only when the program has no arguments, and this process has the runner's.
        Form.StartTimer.Enabled = True
        WaitFor(Function() Not Form.StartTimer.Enabled AndAlso _messagesCurrent >= _messagesProcessed)
    End Sub

    ' Clicks Start Now and waits for the run.
    Protected Sub StartNow()
        Form.StartNowButton.PerformClick()
        WaitForRun()
    End Sub

    ' Waits until a run has ended and its log lines are shown.
    Protected Sub WaitForRun()
        WaitFor(Function() Form.StartNowButton.Enabled AndAlso Not Form.ProcessChannelsBackgroundWorker.IsBusy AndAlso _messagesCurrent >= _messagesProcessed)
    End Sub

    Protected Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim giveUp As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > giveUp Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Protected Function Log() As String
        Return String.Join(vbLf, Form.LogDisplayListBox.Items.Cast(Of String)())
    End Function

    ' The programmes of a channel in TVGuide.xml, each as "start stop title | desc".
    Protected Shared Function Programmes(ByVal channelId As String) As String()
        Dim guide As New XmlDocument With {.XmlResolver = Nothing}
        guide.Load("TVGuide.xml")
        Return guide.SelectNodes("/tv/programme[@channel='" & channelId & "']").Cast(Of XmlElement)().Select(Function(p) p.GetAttribute("start") & " " & p.GetAttribute("stop") & " " & p("title").InnerText & " | " & p("desc").InnerText).ToArray()
    End Function

    ' Runs act on the dialog T that the program shows modally, once ready says so, then closes it.
    Protected Shared Sub OnDialog(Of T As Form)(ByVal ready As Func(Of T, Boolean), ByVal act As Action(Of T))
        Dim poll As New Timer With {.Interval = 20}
        AddHandler poll.Tick, Sub()
                                  Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(ready)
                                  If dialog Is Nothing Then Return
                                  poll.Stop()
                                  act(dialog)
                                  dialog.Close()
                              End Sub
        poll.Start()
    End Sub

    ' A ListBox click or double-click as the mouse raises it.
    Protected Shared Sub Click(ByVal list As ListBox, ByVal item As String, Optional ByVal twice As Boolean = False)
        list.SelectedIndex = list.FindStringExact(item)
        GetType(Control).GetMethod(If(twice, "OnDoubleClick", "OnMouseClick"), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {If(twice, EventArgs.Empty, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Dispose()
    End Sub
End Class
