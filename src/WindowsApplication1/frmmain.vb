Imports System.IO
Imports System.Xml
Imports System.Threading
Namespace WindowsApplication1
Public Class frmmain

    Dim pinglists As ArrayList = New ArrayList
    Dim urlslists As ArrayList = New ArrayList
    Dim pingthread As Thread
    Dim isEnd As Boolean
    Public Delegate Sub updateListBoxInvoker(ByVal status As String)

    Private Sub sendPingToUrl()

        Dim exitsearchingpinger As Boolean = False
        While (Not exitsearchingpinger And Not isEnd)
            Dim url As String = urlslists(0).ToString()
            Dim i As Integer = 0
            While (i <= (pinglists.Count - 1))
                Dim str_url As String = pinglists(i).ToString()
                SendingPingRequest(url, str_url, "ping")
                updateListBox("sending from " & url & " to " & str_url)
                If (isEnd = True) Then
                    Exit While
                End If
                i = i + 1
            End While
            urlslists.RemoveAt(0)
            If (urlslists.Count = 0) Then
                exitsearchingpinger = True
            End If
        End While

    End Sub

    Private Sub sendPingToUrlMultiThread()

        Dim n As Integer
        ' The thread reads t once, at start. The timer moves t forward only after that thread has
        ' been started.
        Dim startindex As Integer = t
        n = t + gap - 1
        ' The slice ends just before the next thread's start, so no entry is sent twice, and the
        ' last slice ends at Total. With gap 2 and Total 10, the thread at t = 8 covers indices 8
        ' and 9, and the one at t = 10 only index 10.
        If (n > Total) Then
            n = Total
        End If

        ' Each thread walks the whole URL list itself.
        Dim u As Integer = 0

        While (u < urlslists.Count And Not isEnd)

            Dim url As String = urlslists(u).ToString()
            Dim i As Integer = startindex
            While (i <= n)
                Dim str_url As String = pinglists(i).ToString()
                SendingPingRequest(url, str_url, "ping")
                updateListBox("sending from " & url & " to " & str_url)
                ' Stop takes effect only after the current request returns, which can take up to
                ' the 5-second timeout.
                If (isEnd = True) Then
                    Exit While
                End If
                i = i + 1

            End While

            u = u + 1
        End While
        Interlocked.Decrement(running)

    End Sub
    Private Sub updateListBox(ByVal status As String)

        If (Me.lststatus.InvokeRequired) Then

            Dim invk As New updateListBoxInvoker(AddressOf updateListBox)
            ' Invoke blocks the worker until the UI thread has added the item.
            Me.Invoke(invk, status)

        Else

            lststatus.Items.Add(status)

        End If

    End Sub

    Private Sub SendingPingRequest(ByVal url As String, ByVal pingurl As String, ByVal msgtype As String)

        Dim request As Net.HttpWebRequest
        Dim response As Net.WebResponse
        Try
            ' The request goes to the address from the URLs list. The ping list entry is only
            ' written into the XML body.
            request = DirectCast(Net.HttpWebRequest.Create(url), Net.HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            request.Timeout = 5000
            WritePost(request, msgtype, pingurl)
            response = request.GetResponse
            response.Close()
        Catch ex As Exception
            ' An error status comes with a response of its own, which is closed too. The failure
            ' goes to the status list, so a ping that was not sent is not taken for sent.
            Dim failed As Net.WebException = TryCast(ex, Net.WebException)
            If (failed IsNot Nothing AndAlso failed.Response IsNot Nothing) Then
                failed.Response.Close()
            End If
            updateListBox("failed sending from " & url & " to " & pingurl & ": " & ex.Message)
        End Try

    End Sub

    Private Shared Sub WritePost(ByVal requestInfo As Net.HttpWebRequest, ByVal msgtypepost As String, ByVal ping_url As String)
        Dim requestStream As IO.Stream
        requestStream = requestInfo.GetRequestStream
        ' Disposing the writer closes the request stream. The body must be complete before
        ' GetResponse is called.
        Using xmlStream As XmlTextWriter = New XmlTextWriter(requestStream, System.Text.Encoding.UTF8)

            xmlStream.WriteStartDocument()
            xmlStream.WriteStartElement("insertpinglog")
            xmlStream.WriteElementString("insertpinglog_msgtype", "ping")
            xmlStream.WriteStartElement("insertpinglog_msgpingcontent")
            xmlStream.WriteStartElement("datasourcepinglogd")
            ' The first entry carries the message type value passed in, and the second carries the
            ' ping address.
            xmlStream.WriteElementString("datasourcepinglogd_ping_url", msgtypepost)
            xmlStream.WriteEndElement()

            xmlStream.WriteStartElement("datasourcepinglogd")
            xmlStream.WriteElementString("datasourcepinglogd_ping_url", ping_url)
            xmlStream.WriteEndElement()

            xmlStream.WriteEndElement()
            xmlStream.WriteEndElement()

        End Using

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The default ping list is pinglists.txt in the application folder.
        txtpingfile.Text = My.Application.Info.DirectoryPath & "\pinglists.txt"
        opnfldlg.Filter = "TXT Files|*.txt|All Files|*.*"
        opnfldlg.FileName = String.Empty
    End Sub

    Private Sub btnopenpinglist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnopenpinglist.Click
        Dim filePath As String
        ' A cancelled dialog still holds the file chosen before, so only OK takes it.
        Dim result As DialogResult = opnfldlg.ShowDialog()
        filePath = opnfldlg.FileName()
        If (result = DialogResult.OK And File.Exists(filePath)) Then
            txtpingfile.Text = filePath
        End If
    End Sub

    Private Sub btnclear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnclear.Click
        txturlslist.Clear()
    End Sub

    Private Sub btnimport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnimport.Click

        Dim result As DialogResult = opnfldlg.ShowDialog()
        Dim filePath As String = opnfldlg.FileName()
        If (result = DialogResult.OK And File.Exists(filePath)) Then

            Dim reader As TextReader = New StreamReader(filePath)
            Dim line As String
            Do
                line = reader.ReadLine
                If (line IsNot Nothing) Then
                    ' A newline is added only between lines, so an empty box does not start with a
                    ' blank line.
                    If (txturlslist.Lines.Length > 0) Then
                        txturlslist.AppendText(Environment.NewLine & line)
                    Else
                        txturlslist.AppendText(line)
                    End If
                End If
            Loop Until line Is Nothing
            reader.Close()
            reader = Nothing
        End If

    End Sub

    Private Sub btnstart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnstart.Click

        If (btnstart.Text = "Start") Then

            Dim pingerfilepath As String = txtpingfile.Text
            If (File.Exists(pingerfilepath)) Then

                If (Not (txturlslist.Text = String.Empty)) Then

                    Dim totalline As Integer
                    Dim reader As TextReader = New StreamReader(pingerfilepath)
                    Dim line As String
                    Me.pinglists.Clear()
                    Me.urlslists.Clear()
                    Do
                        line = reader.ReadLine
                        If (line IsNot Nothing) Then
                            Me.pinglists.Add(line)
                        End If
                    Loop Until line Is Nothing

                    reader.Close()
                    reader = Nothing

                    totalline = txturlslist.Lines.Length

                    For i As Integer = 0 To (totalline - 1)
                        Dim collectedstr As String = txturlslist.Lines(i)
                        Dim result As Boolean = StrComp(Microsoft.VisualBasic.Left(Trim(collectedstr), Len("http://")), "http://", vbTextCompare) = 0
                        If (result) Then
                            Me.urlslists.Add(collectedstr)
                        End If
                    Next
                    btnstart.Text = "Stop"
                    ' This counts the thread started below as the first, so the timer adds quat -
                    ' 1 more, one per second.
                    cnt = 1
                    quat = threadnobar.Value
                    t = 0
                    Total = (pinglists.Count - 1)
                    ' Gap is the slice width, rounded up. With 11 ping lines and quat 6, Total is 10
                    ' and gap is 2, so the threads start at t = 0, 2, 4, 6, 8 and 10, the last at Total.
                    gap = Math.Ceiling(pinglists.Count / quat)

                    isEnd = False
                    running = 1
                    pingthread = New Thread(AddressOf sendPingToUrlMultiThread)
                    pingthread.IsBackground = True
                    pingthread.Start()
                    Timer1.Start()
                    If (quat > 1) Then
                        tmrthread.Start()

                    End If


                Else
                    MsgBox("URLs list can not be empty.")

                End If

            Else
                MsgBox("PingFile is not existing.")

            End If

        Else
            btnstart.Text = "Start"
            isEnd = True

        End If

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' The run ends once every slice has been started and every thread has ended.
        If (cnt >= quat And running = 0) Then

            btnstart.Text = "Start"
            Timer1.Stop()
            tmrthread.Stop()

        Else

            ' Clearing the list keeps it at no more than about 1000 entries while pinging runs.
            If (lststatus.Items.Count > 1000) Then
                lststatus.Items.Clear()
            End If

        End If

    End Sub

    Dim quat, t, Total, gap, cnt, running As Integer
    Private Sub tmrthread_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrthread.Tick

        If (cnt < quat) Then

            t = t + gap
            Interlocked.Increment(running)
            pingthread = New Thread(AddressOf sendPingToUrlMultiThread)
            pingthread.IsBackground = True
            pingthread.Start()
            cnt = cnt + 1
        Else
            tmrthread.Stop()
        End If

    End Sub

    Private Sub threadnobar_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles threadnobar.Scroll
        lblthreadno.Text = threadnobar.Value
        quat = threadnobar.Value
    End Sub


End Class
End Namespace
