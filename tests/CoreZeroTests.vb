' Each test runs Form2 as Main does, with SetDir in a temp folder and the mail going to an SMTP
' listener on localhost (its port is in app.config).
Public Class CoreZeroTests
    ''' <summary>
    ''' A single shared listener serves every test, so port 2525 must match the port the mail
    ''' settings use.
    ''' </summary>
    Private Shared ReadOnly Listener As New TcpListener(Net.IPAddress.Loopback, 2525)
    ' Each mail as {subject, body}.
    Private Shared ReadOnly Mails As New List(Of String())

    ''' <summary>
    ''' Runs once, before the first test, so the listener is up before any form sends mail; the
    ''' background thread does not keep the process alive after the tests end.
    ''' </summary>
    Shared Sub New()
        Listener.Start()
        Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this resets the collected mails and every
    ''' shared setting. SetDir gets a random name that does not exist yet, so no test sees another's
    ''' settings file.
    ''' </summary>
    Public Sub New()
        SyncLock Mails
            Mails.Clear()
        End SyncLock
        SetDir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        PrName = Nothing
        SpServer = "localhost"
        FromAdress = "a@localhost"
        ToAdress = "b@localhost"
        CpuLimit = 100
        ' Three idle seconds keep the countdown short; the tests wait up to 10 seconds for a mail
        ' and pump 4 to 6 seconds when none should come.
        IdleSeconds = 3
        IdleAction = 0
    End Sub

    <Fact>
    Public Sub IdleTotalCpuSendsOneMail()
        OnUiThread(
            Sub()
                Using fm = Watching()
                    Assert.Equal("監視を中止する", fm.アイドリング監視ToolStripMenuItem.Text)
                    Assert.False(fm.設定ToolStripMenuItem.Enabled)
                    ' Waits up to 10 seconds for the first mail, then 1.5 seconds more so that a
                    ' second mail, if one were sent, would show up in the count checked after the
                    ' form closes.
                    Assert.True(PumpUntil(Function() MailCount() > 0, 10))
                    PumpUntil(Function() False, 1.5)
                    Assert.Matches("^Cpu:\d+ %$", fm.NotifyIcon1.Text)
                    Assert.Equal("アイドリング監視", fm.アイドリング監視ToolStripMenuItem.Text)
                    Assert.True(fm.設定ToolStripMenuItem.Enabled)
                End Using
            End Sub)
        ' Read without the lock, because the form's thread has ended and the listener has nothing
        ' more to add.
        Assert.Equal(1, Mails.Count)
        Assert.Equal("CoreZero", Mails(0)(0))
        Assert.EndsWith("Cpuが休止しました。", Mails(0)(1))

        ' A mail that cannot be sent is reported before watching turns off.
        ToAdress = "b"
        OnUiThread(
            Sub()
                Using fm = Watching()
                    ' The address "b" has no domain, so sending fails; pumping until 設定 is enabled
                    ' again lets the error box appear before watching turns off.
                    Assert.Equal("CoreZero", MessageShown(Sub() PumpUntil(Function() fm.設定ToolStripMenuItem.Enabled, 10)))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub LoadAboveThresholdSendsNoMail()
        ' With a limit of 1 and one spinning thread per processor, total CPU stays above the limit
        ' for the whole watch.
        CpuLimit = 1
        ' The lambdas capture busy, so setting it to False in Finally stops every spinner even
        ' when an assertion fails.
        Dim busy = True
        For i = 1 To Environment.ProcessorCount
            Dim t As New Thread(
                Sub()
                    Do While busy
                    Loop
                End Sub) With {.IsBackground = True}
            t.Start()
        Next
        Try
            OnUiThread(
                Sub()
                    Using fm = Watching()
                        ' Six seconds is twice IdleSeconds, so an idle countdown would have
                        ' finished had the load dropped.
                        PumpUntil(Function() False, 6)
                        Assert.Equal("監視を中止する", fm.アイドリング監視ToolStripMenuItem.Text)
                    End Using
                End Sub)
        Finally
            busy = False
        End Try
        Assert.Equal(0, MailCount())
    End Sub

    <Fact>
    Public Sub StopWatchingBeforeCountdownSendsNoMail()
        OnUiThread(
            Sub()
                Using fm = Watching()
                    ' 1.5 seconds is under the 3 idle seconds, so watching stops before the
                    ' countdown can finish.
                    PumpUntil(Function() False, 1.5)
                    fm.アイドリング監視ToolStripMenuItem.PerformClick()
                    Assert.Equal("アイドリング監視", fm.アイドリング監視ToolStripMenuItem.Text)
                    Assert.True(fm.設定ToolStripMenuItem.Enabled)
                    ' Four more seconds takes the total past the 3 seconds, so a countdown that
                    ' kept running would have mailed by now.
                    PumpUntil(Function() False, 4)
                End Using
            End Sub)
        Assert.Equal(0, MailCount())
    End Sub

    <Fact>
    Public Sub WatchedProgramEndSendsMailAndEndsDialog()
        ' The constructor only names SetDir, so the folder is created here before the script is
        ' written into it.
        Directory.CreateDirectory(SetDir)
        PrName = Path.Combine(SetDir, "short.sh")
        File.WriteAllText(PrName, "#!/bin/sh" & vbLf & "sleep 1" & vbLf)
        ' The script must be executable to start, so this needs sh and chmod on the host.
        Process.Start("chmod", "+x " & PrName).WaitForExit()
        OnUiThread(
            Sub()
                Using fm As New Form2
                    Dim closedOn As Thread = Nothing
                    ' Records which thread runs FormClosing, so the assertion can check that the
                    ' form closed on its own thread.
                    AddHandler fm.FormClosing, Sub() closedOn = Thread.CurrentThread
                    ' BeginInvoke queues the click until after Shown, so watching starts once
                    ' ShowDialog's message loop is running.
                    AddHandler fm.Shown, Sub() fm.BeginInvoke(New MethodInvoker(AddressOf fm.アイドリング監視ToolStripMenuItem.PerformClick))
                    fm.ShowDialog()
                    ' Under Mono, only an exit on the form's own thread ends ShowDialog in Main.
                    Assert.Same(Thread.CurrentThread, closedOn)
                    Assert.False(fm.NotifyIcon1.Visible)
                End Using
            End Sub)
        Assert.Equal(1, Mails.Count)
        Assert.EndsWith("が終了しました。", Mails(0)(1))

        ' A program that cannot be started is reported, and the dialog ends.
        PrName = Path.Combine(SetDir, "none.sh")
        OnUiThread(
            Sub()
                Using fm As New Form2
                    Assert.Equal("CoreZero", MessageShown(Sub() fm.ShowDialog()))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub PowerOffCallsExitWindowsEx()
        IdleAction = 1
        ' The file is not created here; its appearance is taken as the sign that ExitWindowsEx was
        ' called.
        Dim record = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("USER32_STUB_LOG", record)
        OnUiThread(
            Sub()
                Using fm = Watching()
                    Assert.True(PumpUntil(Function() File.Exists(record), 10))
                    PumpUntil(Function() False, 1)
                End Using
            End Sub)
        ' Only the logged line is compared; the numbers are checked as they stand.
        Assert.Equal("ExitWindowsEx uFlags=12 dwReason=0", File.ReadAllText(record).Trim())
        Assert.Equal(0, MailCount())
    End Sub

    <Fact>
    Public Sub SettingsFileRoundTripAndShortFile()
        SpServer = "smtp.localhost"
        FromAdress = "監視係@localhost"
        CpuLimit = 7
        IdleSeconds = 9
        IdleAction = 1
        SaveData()
        ' Clearing every value first means each one asserted below must have come from the file.
        SpServer = "" : FromAdress = "" : ToAdress = "" : CpuLimit = 0 : IdleSeconds = 0 : IdleAction = 0
        LoadData()
        Assert.Equal({"smtp.localhost", "監視係@localhost", "b@localhost"}, {SpServer, FromAdress, ToAdress})
        Assert.Equal({7, 9, 1}, {CpuLimit, IdleSeconds, IdleAction})

        ' Four fields only: IdleSeconds and IdleAction keep the values read before.
        Dim bs = Enc.GetBytes("s2" & vbTab & "f2" & vbTab & "t2" & vbTab & "5")
        For i = 0 To bs.Length - 1
            ' Each byte is inverted. LoadData reads the four fields back as s2, f2, t2 and 5, so
            ' it undoes this inversion.
            bs(i) = bs(i) Xor &HFF
        Next
        File.WriteAllBytes(Path.Combine(SetDir, "Set.dat"), bs)
        LoadData()
        Assert.Equal({"s2", "f2", "t2"}, {SpServer, FromAdress, ToAdress})
        Assert.Equal({5, 9, 1}, {CpuLimit, IdleSeconds, IdleAction})

        ' A settings folder that cannot be made, as a file stands in its place: the failure is shown.
        SetDir = Path.Combine(SetDir, "Set.dat")
        ' MessageShown needs a message loop for its timer, so it runs on a UI thread like the form
        ' tests.
        OnUiThread(Sub() Assert.Equal("CoreZero", MessageShown(AddressOf SaveData)))
    End Sub

    <Fact>
    Public Sub SettingsDialogSavesOrCancels()
        OnUiThread(
            Sub()
                Using fm As New Form2
                    fm.Show()
                    UseSettings(fm, Sub(dlg)
                                        dlg.SpServerTextBox.Text = "mail.localhost"
                                        dlg.FromAdressTextBox.Text = "x@localhost"
                                        dlg.ToAdressTextBox.Text = "y@localhost"
                                        dlg.CpuLimitTextBox.Text = "20"
                                        dlg.IdleSecondsTextBox.Text = "5"
                                        dlg.PowerOffRadioButton.Checked = True
                                        dlg.OK_Button.PerformClick()
                                    End Sub)
                    ' Five idle seconds become an interval of 5 × 1000 = 5000 ms.
                    Assert.Equal(5000, fm.Timer2.Interval)
                    Dim entered = {SpServer, FromAdress, ToAdress, CpuLimit, IdleSeconds, IdleAction}
                    Assert.Equal({"mail.localhost", "x@localhost", "y@localhost", 20, 5, 1}, entered)
                    ' Clearing some values in memory shows that LoadData brings back what OK
                    ' saved.
                    SpServer = "" : CpuLimit = 0 : IdleAction = 0
                    LoadData()
                    Assert.Equal(entered, {SpServer, FromAdress, ToAdress, CpuLimit, IdleSeconds, IdleAction})

                    UseSettings(fm, Sub(dlg)
                                        ' An empty limit gives Val 0, and the assertion below
                                        ' expects it stored as 1.
                                        dlg.CpuLimitTextBox.Text = ""
                                        dlg.OK_Button.PerformClick()
                                    End Sub)
                    Assert.Equal(1, CpuLimit)

                    UseSettings(fm, Sub(dlg)
                                        dlg.SpServerTextBox.Text = "other.localhost"
                                        dlg.IdleSecondsTextBox.Text = "60"
                                        dlg.MailRadioButton.Checked = True
                                        ' Cancel must leave both memory and the file as OK last
                                        ' left them. The file check below leaves out CpuLimit,
                                        ' which was 1 in memory.
                                        dlg.Cancel_Button.PerformClick()
                                    End Sub)
                    Assert.Equal({"mail.localhost", 1, 5, 1}, {SpServer, CpuLimit, IdleSeconds, IdleAction})
                    LoadData()
                    Assert.Equal({"mail.localhost", 5, 1}, {SpServer, IdleSeconds, IdleAction})
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ExitItemEndsDialogAndHidesIcon()
        OnUiThread(
            Sub()
                Using fm As New Form2
                    AddHandler fm.Shown, Sub() fm.BeginInvoke(New MethodInvoker(AddressOf fm.終了ToolStripMenuItem.PerformClick))
                    fm.ShowDialog()
                    Assert.False(fm.NotifyIcon1.Visible)
                End Using
            End Sub)
    End Sub

    ' Form2 shown, with watching turned on from its menu.
    Private Shared Function Watching() As Form2
        ' The caller owns the returned form and disposes it with Using.
        Dim fm As New Form2
        fm.Show()
        fm.アイドリング監視ToolStripMenuItem.PerformClick()
        Return fm
    End Function

    ' Answers the dialog that the 設定 item opens; returns once it has closed.
    Private Shared Sub UseSettings(ByVal fm As Form2, ByVal answer As Action(Of Form1))
        ' The timer tick is delivered by the message loop the dialog runs while PerformClick has
        ' not yet returned.
        Answering(Function(f) TypeOf f Is Form1, Sub(f) answer(f), AddressOf fm.設定ToolStripMenuItem.PerformClick)
    End Sub

    ' Runs steps, closing the message box that they show; returns its title, or Nothing if none showed.
    Private Shared Function MessageShown(ByVal steps As Action) As String
        Dim title As String = Nothing
        ' The box is matched by its class name alone.
        Answering(Function(f) f.GetType().Name = "MessageBoxForm",
                  Sub(box)
                      title = box.Text
                      box.Close()
                  End Sub, steps)
        Return title
    End Function

    ' Runs steps, handing the first visible open form that fits to answer while they run.
    Private Shared Sub Answering(ByVal fits As Func(Of Form, Boolean), ByVal answer As Action(Of Form), ByVal steps As Action)
        ' Polls every 100 ms. Stopping before answering means one form is answered once, even if
        ' answering pumps messages. Disposing after steps keeps the timer from firing into a later
        ' test.
        Using tm As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler tm.Tick, Sub()
                                    ' Requiring Visible skips forms that exist but are not shown
                                    ' yet.
                                    Dim open = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso fits(f))
                                    If open IsNot Nothing Then
                                        tm.Stop()
                                        answer(open)
                                    End If
                                End Sub
            tm.Start()
            steps()
        End Using
    End Sub

    ' A thread of its own for each test's forms, as Main has; a form that never closes fails.
    Private Shared Sub OnUiThread(ByVal steps As Action)
        ' An exception on the STA thread is kept, then rethrown on the test thread with its
        ' original stack trace.
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    steps()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        ' Windows Forms needs a single-threaded apartment.
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ' Steps that run past 20 seconds fail the test, and their thread is left running.
        Assert.True(t.Join(20000), "the form did not close")
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Pumps messages every 20 ms until done holds or the time runs out, then returns a final
    ''' check. With Function() False, it is a timed wait that keeps the form responsive. For
    ''' example, PumpUntil(Function() False, 1.5) returns False after about 1.5 seconds.
    ''' </summary>
    Private Shared Function PumpUntil(ByVal done As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Dim limit = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > limit
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return done()
    End Function

    Private Shared Function MailCount() As Integer
        ' Serve adds mails from its own thread, so every read from a form's thread takes the lock.
        SyncLock Mails
            Return Mails.Count
        End SyncLock
    End Function

    ' A plain SMTP listener: it takes every mail, keeping its subject and its base64 body decoded.
    Private Shared Sub Serve()
        ' Serves one client at a time and answers 250 to every command except DATA and QUIT, so
        ' any sender and recipient are accepted.
        Do
            Using client = Listener.AcceptTcpClient()
                Dim reader As New StreamReader(client.GetStream(), Encoding.ASCII)
                Dim writer As New StreamWriter(client.GetStream(), Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                writer.WriteLine("220 localhost")
                Dim line = reader.ReadLine()
                Do While line IsNot Nothing AndAlso Not line.StartsWith("QUIT")
                    If line.StartsWith("DATA") Then
                        writer.WriteLine("354 go on")
                        Dim data As New StringBuilder
                        line = reader.ReadLine()
                        Do Until line = "."
                            data.Append(line & vbCrLf)
                            line = reader.ReadLine()
                        Loop
                        ' The first blank line splits the headers from the body; the body must be
                        ' base64 for the decode below.
                        Dim parts = data.ToString().Split({vbCrLf & vbCrLf}, 2, StringSplitOptions.None)
                        Dim subject = Text.RegularExpressions.Regex.Match(parts(0), "^Subject: (.*)$", Text.RegularExpressions.RegexOptions.Multiline).Groups(1).Value.Trim()
                        SyncLock Mails
                            ' Decoded as UTF-8 so the Japanese body text can be compared.
                            Mails.Add({subject, Encoding.UTF8.GetString(Convert.FromBase64String(parts(1)))})
                        End SyncLock
                    End If
                    ' After DATA, this line acknowledges the finished message.
                    writer.WriteLine("250 OK")
                    line = reader.ReadLine()
                Loop
                writer.WriteLine("221 bye")
            End Using
        Loop
    End Sub
End Class
