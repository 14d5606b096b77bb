Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml
Imports WindowsApplication1
Imports Xunit

' Drives frmmain through its own controls under Mono and Xvfb. Pings go to an HttpListener on
' 127.0.0.1 that the test starts.
Public Class FrmmainTests

    ' Records the path and the entry named in each POST it receives.
    Private Class PingServer
        Implements IDisposable
        Public ReadOnly Prefix As String
        Public ReadOnly Received As New List(Of String)
        Private ReadOnly listener As New HttpListener
        Private ReadOnly delay As Integer

        ''' <summary>
        ''' delayMs holds back each response, so a sender waits that long per request.
        ''' StopEndsTheRunAfterTheCurrentRequest uses this to slow a run enough to stop it partway.
        ''' </summary>
        Public Sub New(Optional ByVal delayMs As Integer = 0)
            delay = delayMs
            ' Binding to port 0 makes the system pick a free port. The port is read and then
            ' released so HttpListener can claim it. Tests running side by side then get their own
            ' servers.
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Prefix = "http://127.0.0.1:" & port & "/"
            listener.Prefixes.Add(Prefix)
            listener.Start()
            Dim th As New Thread(AddressOf Serve)
            ' As a background thread, the blocked GetContext call cannot keep the test process
            ' alive.
            th.IsBackground = True
            th.Start()
        End Sub

        ''' <summary>
        ''' Dispose closes the listener, which makes GetContext throw. The empty Catch absorbs that
        ''' and ends the thread.
        ''' </summary>
        Private Sub Serve()
            Try
                While listener.IsListening
                    Dim ctx As HttpListenerContext = listener.GetContext()
                    Dim doc As New XmlDocument
                    doc.Load(ctx.Request.InputStream)
                    ' Only the last matching node is recorded, so a body that holds several
                    ' entries counts as the final one.
                    Dim entries As XmlNodeList = doc.SelectNodes("//datasourcepinglogd_ping_url")
                    ' Serve adds records on its own thread while the test thread reads them
                    ' through Count and CountOf, so every access locks the same list.
                    SyncLock Received
                        Received.Add(ctx.Request.Url.AbsolutePath & " " & entries(entries.Count - 1).InnerText)
                    End SyncLock
                    ' Sleeping before Close keeps the sender's request open for the delay.
                    Thread.Sleep(delay)
                    ctx.Response.Close()
                End While
            Catch ex As Exception
            End Try
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                SyncLock Received
                    Return Received.Count
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Returns how many records equal line exactly, so a test can check that an entry reached a
        ''' URL once per run.
        ''' </summary>
        Public Function CountOf(ByVal line As String) As Integer
            SyncLock Received
                Return Received.FindAll(Function(r) r = line).Count
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Close()
        End Sub
    End Class

    Private Shared Function Ctl(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' The search goes through nested containers and takes the first match. It throws if no
        ' control has the name, or if the match is not of type T.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Calling DoEvents keeps the form's message loop running, so its handlers and cross-thread
    ''' updates still happen while the test waits. Passing a condition that is always False turns
    ''' this into a plain timed wait.
    ''' </summary>
    Private Shared Function Pump(ByVal done As Func(Of Boolean), Optional ByVal timeoutMs As Integer = 20000) As Boolean
        Dim until As DateTime = DateTime.Now.AddMilliseconds(timeoutMs)
        ' The condition is checked again after the loop, so a timeout returns False and the
        ' caller's Assert fails.
        While Not done() And DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return done()
    End Function

    ' Runs answer on the next dialog that opens over the form, from inside the dialog's own loop.
    Private Shared Sub OnNextDialog(ByVal form As Form, ByVal answer As Action(Of Form))
        ' A Forms timer ticks on the UI thread. A modal dialog runs its own message loop, so the
        ' tick still fires while the button click that opened the dialog is blocked. That is why
        ' callers must set this up before PerformClick.
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If f IsNot form And f.Visible Then
                                         ' The timer stops before answer runs, so each call
                                         ' handles exactly one dialog.
                                         tmr.Stop()
                                         answer(f)
                                         Return
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    ' Types path into the file dialog's name box and presses its Open button.
    Private Shared Sub ChooseFile(ByVal form As Form, ByVal path As String)
        OnNextDialog(form, Sub(dlg)
                               ' This assumes the control focused when the dialog opens is the
                               ' file name box.
                               dlg.ActiveControl.Text = path
                               CType(dlg.AcceptButton, Button).PerformClick()
                           End Sub)
    End Sub

    ' Closes the next message box and returns its text.
    Private Shared Function CloseMessage(ByVal form As Form) As Func(Of String)
        Dim text As String = Nothing
        OnNextDialog(form, Sub(dlg)
                               ' The message text is read from the dialog's private field
                               ' msgbox_text through reflection.
                               text = CStr(dlg.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg))
                               dlg.Close()
                           End Sub)
        ' A function is returned because text is only filled in once the dialog appears during the
        ' later click. Call it after PerformClick returns.
        Return Function() text
    End Function

    Private Shared Function NewForm() As frmmain
        Dim form As New frmmain
        form.Show()
        ' Letting one round of messages run makes the form's load and layout finish before tests
        ' touch its controls.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function PingFile(ByVal count As Integer) As String
        Dim path As String = IO.Path.GetTempFileName()
        Dim lines As New List(Of String)
        For i As Integer = 1 To count
            lines.Add("http://entry" & i & ".example/")
        Next
        File.WriteAllLines(path, lines)
        Return path
    End Function

    ' Fills the ping list file box and the URL list, and returns the Start button.
    Private Shared Function Prepare(ByVal form As Form, ByVal entries As Integer, ByVal urls As String) As Button
        Ctl(Of TextBox)(form, "txtpingfile").Text = PingFile(entries)
        Ctl(Of TextBox)(form, "txturlslist").Text = urls
        Return Ctl(Of Button)(form, "btnstart")
    End Function

    ' Moves the thread track bar to value as a user's scroll does.
    Private Shared Sub SlideThreads(ByVal form As Form, ByVal value As Integer)
        Dim bar As TrackBar = Ctl(Of TrackBar)(form, "threadnobar")
        bar.Value = value
        ' Setting Value does not raise Scroll. Calling the protected OnScroll runs the form's
        ' scroll handler, as a user's drag would.
        GetType(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub StartShowsDefaultPingListInProgramFolder()
        Using form As frmmain = NewForm()
            Assert.True(form.Visible)
            Assert.Equal("Pinger", form.Text)
            Dim folder As String = IO.Path.GetDirectoryName(GetType(frmmain).Assembly.Location)
            ' The expected path joins the folder with a literal backslash, whatever the platform's
            ' separator.
            Assert.Equal(folder & "\pinglists.txt", Ctl(Of TextBox)(form, "txtpingfile").Text)
        End Using
    End Sub

    <Fact>
    Public Sub OpenPutsChosenFileIntoPingListBox()
        Dim path As String = PingFile(1)
        Using form As frmmain = NewForm()
            ChooseFile(form, path)
            ' ChooseFile is queued before the click because the click blocks until the dialog
            ' closes.
            Ctl(Of Button)(form, "btnopenpinglist").PerformClick()
            Assert.Equal(path, Ctl(Of TextBox)(form, "txtpingfile").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ImportAppendsEachLineWithoutLeadingBlank()
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllLines(path, {"http://one.example/", "http://two.example/"})
        Using form As frmmain = NewForm()
            Dim urls As TextBox = Ctl(Of TextBox)(form, "txturlslist")
            ChooseFile(form, path)
            Ctl(Of Button)(form, "btnimport").PerformClick()
            ' Importing the same two-line file twice must give exactly four lines. The first
            ' import adds no blank line at the top, and the second appends after the existing
            ' text.
            ChooseFile(form, path)
            Ctl(Of Button)(form, "btnimport").PerformClick()
            Assert.Equal({"http://one.example/", "http://two.example/", "http://one.example/", "http://two.example/"}, urls.Lines)
        End Using
    End Sub

    <Fact>
    Public Sub ClearEmptiesUrlList()
        Using form As frmmain = NewForm()
            Dim urls As TextBox = Ctl(Of TextBox)(form, "txturlslist")
            urls.Text = "http://one.example/"
            Ctl(Of Button)(form, "btnclear").PerformClick()
            Assert.Equal("", urls.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartSendsEveryEntryToEveryUrlOncePerRun()
        Using server As New PingServer, form As frmmain = NewForm()
            ' Three URL lines are given, but the ftp line is expected to be skipped. Two URLs
            ' times 12 entries gives 24 pings per run.
            Dim start As Button = Prepare(form, 12, server.Prefix & "a" & vbCrLf & "ftp://skipped.example/" & vbCrLf & server.Prefix & "b")
            Dim status As ListBox = Ctl(Of ListBox)(form, "lststatus")
            For run As Integer = 1 To 2
                start.PerformClick()
                ' The caption changes to Stop as soon as the click returns. It changes back to
                ' Start when the run ends, which is what Pump waits for.
                Assert.Equal("Stop", start.Text)
                Assert.True(Pump(Function() start.Text = "Start"))
                Assert.Equal(24 * run, server.Count)
                ' The status list is not cleared between runs, so it holds 24, then 48 lines, in
                ' step with the server.
                Assert.Equal(24 * run, status.Items.Count)
                For i As Integer = 1 To 12
                    Assert.Equal(run, server.CountOf("/a http://entry" & i & ".example/"))
                    Assert.Equal(run, server.CountOf("/b http://entry" & i & ".example/"))
                Next
            Next
            ' The first status line names the first URL and the first entry.
            Assert.Equal("sending from " & server.Prefix & "a to http://entry1.example/", status.Items(0))
        End Using
    End Sub

    <Fact>
    Public Sub TrackBarSetsThreadsAndEachStartsItsSlice()
        Using server As New PingServer, form As frmmain = NewForm()
            SlideThreads(form, 2)
            ' The label must follow the track bar once the scroll handler runs.
            Assert.Equal("2", Ctl(Of Label)(form, "lblthreadno").Text)
            Dim start As Button = Prepare(form, 6, server.Prefix & "a")
            start.PerformClick()
            Assert.True(Pump(Function() start.Text = "Start"))
            ' Gap 3: the first thread runs entries 1 to 3, the second 4 to 6.
            Assert.Equal(6, server.Count)
            For i As Integer = 1 To 6
                Assert.Equal(1, server.CountOf("/a http://entry" & i & ".example/"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub EveryEntryIsSentWhenThreadsDoNotDivideTheList()
        Using server As New PingServer, form As frmmain = NewForm()
            ' Eleven entries over six threads do not split evenly. Each entry must still be sent
            ' exactly once, with no gap or overlap between the threads' slices.
            SlideThreads(form, 6)
            Dim start As Button = Prepare(form, 11, server.Prefix & "a")
            start.PerformClick()
            Assert.True(Pump(Function() start.Text = "Start"))
            For i As Integer = 1 To 11
                Assert.Equal(1, server.CountOf("/a http://entry" & i & ".example/"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsTheRunAfterTheCurrentRequest()
        ' With each response held for 300 ms, a 20-entry run lasts long enough to stop partway
        ' through.
        Using server As New PingServer(300), form As frmmain = NewForm()
            Dim start As Button = Prepare(form, 20, server.Prefix & "a")
            start.PerformClick()
            Assert.True(Pump(Function() server.Count >= 2))
            ' A second click stops the run, and the caption returns to Start at once, without
            ' waiting for requests to finish.
            start.PerformClick()
            Assert.Equal("Start", start.Text)
            ' After a 1.5 s wait, the count is taken. A further 1.5 s must add nothing, showing no
            ' new requests start after Stop.
            Pump(Function() False, 1500)
            Dim sent As Integer = server.Count
            Pump(Function() False, 1500)
            Assert.Equal(sent, server.Count)
            ' The upper bound allows for requests already under way when Stop was clicked.
            Assert.InRange(sent, 2, 4)
        End Using
    End Sub

    <Fact>
    Public Sub StartRefusesMissingPingFileAndEmptyUrlList()
        Using server As New PingServer, form As frmmain = NewForm()
            Dim start As Button = Ctl(Of Button)(form, "btnstart")
            ' The URL list is valid here, so only the missing ping file can cause the message.
            Ctl(Of TextBox)(form, "txtpingfile").Text = IO.Path.Combine(IO.Path.GetTempPath(), "no-such-pinglist.txt")
            Ctl(Of TextBox)(form, "txturlslist").Text = server.Prefix & "a"
            Dim message As Func(Of String) = CloseMessage(form)
            start.PerformClick()
            Assert.Equal("PingFile is not existing.", message())

            ' Now the ping file exists but the URL list is empty, so this check gives the second
            ' message.
            Prepare(form, 3, "")
            message = CloseMessage(form)
            start.PerformClick()
            Assert.Equal("URLs list can not be empty.", message())

            Assert.Equal("Start", start.Text)
            Pump(Function() False, 500)
            ' Neither refused click may start a run or send anything, even after messages are
            ' pumped for a while.
            Assert.Equal(0, server.Count)
        End Using
    End Sub

End Class
