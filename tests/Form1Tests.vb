' Each test opens Form1 as Main does, in a working folder of its own, and serves its own small
' update site on the address that App.config names.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the constructor body, so the form is built before the working
    ''' folder below is switched; the tests touch files only after Show.
    ''' </summary>
    Private ReadOnly form As New WebUpdate.Form1
    Private ReadOnly site As New Net.HttpListener

    Public Sub New()
        ' Each test gets a fresh random folder under the temp path, so files such as starter.cmd
        ' and ran.txt from one test cannot be seen by another.
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        ' Closing the listener makes a GetContext call that is blocked in Serve's thread throw,
        ' which ends that thread.
        site.Close()
    End Sub

    ' Serves the list of these updates, and any other file as size bytes.
    Private Sub Serve(ByVal updates As String, Optional ByVal size As Integer = 10)
        ' HttpListener prefixes must end in "/", so the root of the UpdateUrl is used, and every
        ' path on that host and port reaches this site.
        site.Prefixes.Add(New Uri(New Uri(Configuration.ConfigurationManager.AppSettings("UpdateUrl")), "/").ToString())
        site.Start()
        Dim server As New Threading.Thread(
            Sub()
                ' The empty catch below lets the loop end quietly once Dispose closes the
                ' listener.
                Try
                    Do
                        Dim context As Net.HttpListenerContext = site.GetContext()
                        ' Paths ending in .xml get the list under an <updates> root, which the
                        ' stub selects with /updates/update; any other path gets size zero bytes,
                        ' since VB's bound size - 1 gives size elements.
                        Dim body As Byte() = If(context.Request.Url.AbsolutePath.EndsWith(".xml"), Text.Encoding.UTF8.GetBytes("<updates>" & updates & "</updates>"), New Byte(size - 1) {})
                        ' The stub takes its progress total from this length, so without it the
                        ' percentage could not be worked out.
                        context.Response.ContentLength64 = body.Length
                        context.Response.OutputStream.Write(body, 0, body.Length)
                        context.Response.Close()
                    Loop
                Catch ex As Exception
                End Try
            End Sub)
        server.IsBackground = True
        server.Start()
    End Sub

    ' Pumps the form's messages until the condition holds or the time is up.
    Private Function WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition() OrElse Date.Now > deadline
            ' The stub raises its events through Invoke, which blocks its worker until this thread
            ' pumps messages, so without DoEvents no event ever arrives.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' The condition is checked again because the loop may have ended on the deadline; False
        ' therefore means a timeout.
        Return condition()
    End Function

    Private Function Status() As String
        Return form.Controls("edtProgress").Text
    End Function

    Private Sub StartUpdate()
        form.Show()
        ' PerformClick raises Click only on a button that can be selected, so the form must be
        ' shown first.
        CType(form.Controls("btnStart"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub StartDeletesTheStarterOfAnEarlierRun()
        IO.File.WriteAllText("starter.cmd", "echo old")
        form.Show()
        Assert.False(IO.File.Exists("starter.cmd"))
    End Sub

    <Fact>
    Public Sub CheckFindsNoUpdateNewerThanTheProgram()
        Serve("<update version='1.0.0.0' file='a.txt'>echo ran> ran.txt</update>")
        StartUpdate()
        ' No event has been pumped yet, so this text is the one the click sets directly.
        Assert.Equal("Checking for new updates...", Status())
        Assert.True(WaitUntil(Function() Status() = "There are no new updates available."))
        Assert.False(IO.File.Exists("a.txt"))
    End Sub

    <Fact>
    Public Sub DownloadShowsProgressThenRunsTheScriptInPlace()
        ' 10000 bytes arrive in 4096-byte chunks of 4096, 4096 and 1808, and the last progress
        ' event reports 10000 of 10000, which is 100 %.
        Serve("<update version='1.0.0.0' file='a.txt'>echo old> ran.txt</update><update version='1.0.0.1' file='b.txt'>echo ran> ran.txt</update>", 10000)
        StartUpdate()
        ' RunScript sets no working directory, so the shell inherits the test's folder and writes
        ' ran.txt there.
        Assert.True(WaitUntil(Function() IO.File.Exists("ran.txt")))
        Assert.Equal("Downloading 1 update: 100 % completed...", Status())
        Assert.Equal(10000, New IO.FileInfo("b.txt").Length)
    End Sub

    <Fact>
    Public Sub AnErrorWordInTheScriptOutputEndsTheRun()
        ' The expected status relies on the form having put a word into ErrorWords that is found
        ' in "Copy FAILED".
        Serve("<update version='1.0.0.1' file='a.txt'>echo Copy FAILED</update><update version='1.0.0.2' file='b.txt'>echo ran</update>")
        StartUpdate()
        Assert.True(WaitUntil(Function() Status() = "Cannot download data from the web! ""Copy FAILED"" error occured."))
        ' The exception thrown for the first script leaves the update loop before b.txt is
        ' downloaded.
        Assert.False(IO.File.Exists("b.txt"))
    End Sub

    <Fact>
    Public Sub AnUpdateThatNeedsTheProgramClosedIsQueuedAndNoKeepsItOpen()
        Serve("<update version='1.0.0.1' file='a.txt' terminate='true'>echo ran> ran.txt</update>")
        Dim answered As Boolean = False
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick,
            Sub()
                ' ToArray copies the forms, because setting DialogResult closes a modal dialog and
                ' changes OpenForms during the loop.
                For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(open) open IsNot form).ToArray()
                    dialog.DialogResult = DialogResult.No
                    answered = True
                Next
            End Sub
        answer.Start()
        StartUpdate()
        ' A count of 1 means only the main form is left open.
        Assert.True(WaitUntil(Function() answered AndAlso Application.OpenForms.Count = 1))
        answer.Stop()
        Assert.Equal("echo ran> ran.txt" & Environment.NewLine, IO.File.ReadAllText("starter.cmd"))
        Assert.False(IO.File.Exists("ran.txt"))
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub ASiteThatCannotBeReachedIsReported()
        ' Serve is not called, so nothing listens, and the stub's catch reports the WebClient
        ' failure as OnError.
        StartUpdate()
        Assert.True(WaitUntil(Function() Status().StartsWith("Cannot download data from the web! """)))
    End Sub

    <Fact>
    Public Sub CancelEndsTheDownloadAndRunsNoScript()
        ' One million bytes take about 245 chunks, which leaves time to cancel during the
        ' download.
        Serve("<update version='1.0.0.1' file='a.txt'>echo ran> ran.txt</update>", 1000000)
        StartUpdate()
        Assert.True(WaitUntil(Function() Status().StartsWith("Downloading 1 update")))
        CType(form.Controls("btnCancel"), Button).PerformClick()
        Dim cancelled As String = Status()
        ' If Cancel reaches Stop, the worker's next Raise throws OperationCanceledException, which
        ' is swallowed, so neither a script nor a new status may follow within 2 seconds.
        Assert.False(WaitUntil(Function() IO.File.Exists("ran.txt") OrElse Status() <> cancelled, 2))
    End Sub

    <Fact>
    Public Sub CloseQueuesTheRestart()
        form.Show()
        form.Close()
        Assert.EndsWith("start WebUpdate.exe" & Environment.NewLine, IO.File.ReadAllText("starter.cmd"))
    End Sub
End Class
