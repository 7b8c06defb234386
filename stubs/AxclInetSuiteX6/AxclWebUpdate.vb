' Stand-in for the ActiveX web update control that Form1 hosts, which can't be had here (no COM).
' It does the update work itself: it reads the update list that appSettings "UpdateUrl" names,
' downloads each update newer than the program, then runs its script or hands it to the program.
Public Class AxclWebUpdate
    Inherits Control
    Implements ISupportInitialize

    ''' <summary>
    ''' OcxState is only stored here and never read, unlike AxHost, where it carries the persisted
    ''' state that restores the ActiveX control's properties.
    ''' </summary>
    Public OcxState As AxHost.State
    Public ReadOnly ErrorWords As New List(Of String)
    Private runNo As Integer

    Public Event OnDownloadProgress(ByVal sender As Object, ByVal e As IclWebUpdateEvents_OnDownloadProgressEvent)
    Public Event OnError(ByVal sender As Object, ByVal e As IclWebUpdateEvents_OnErrorEvent)
    Public Event OnNoUpdatesFound(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnRunUpdate(ByVal sender As Object, ByVal e As IclWebUpdateEvents_OnRunUpdateEvent)
    Public Event OnTerminating(ByVal sender As Object, ByVal e As IclWebUpdateEvents_OnTerminatingEvent)

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

    Public Sub Start()
        Dim no As Integer = runNo
        Dim version As Version = FindForm().GetType().Assembly.GetName().Version
        Dim worker As New Threading.Thread(Sub() Run(no, version))
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub [Stop]()
        runNo += 1
    End Sub

    ' Raises an event on the control's thread; a run that Stop has ended raises nothing more.
    Private Sub Raise(ByVal no As Integer, ByVal handler As Action)
        Invoke(Sub() If no = runNo Then handler())
        If no <> runNo Then Throw New OperationCanceledException()
    End Sub

    Private Sub Run(ByVal no As Integer, ByVal version As Version)
        Try
            Dim listUrl As New Uri(ConfigurationManager.AppSettings("UpdateUrl"))
            Dim list As New Xml.XmlDocument()
            Using client As New Net.WebClient()
                list.LoadXml(client.DownloadString(listUrl))
            End Using
            Dim updateNo As Integer = 0
            Dim terminate As Boolean = False
            For Each update As Xml.XmlElement In list.SelectNodes("/updates/update")
                If New Version(update.GetAttribute("version")) <= version Then Continue For
                Download(no, updateNo, New Uri(listUrl, update.GetAttribute("file")))
                Dim e As New IclWebUpdateEvents_OnRunUpdateEvent With {.aNeedTerminate = update.GetAttribute("terminate") = "true"}
                e.aUpdateScript.Text = update.InnerText
                Raise(no, Sub() RaiseEvent OnRunUpdate(Me, e))
                If e.canRun Then RunScript(e.aUpdateScript.Text)
                terminate = terminate Or e.aNeedTerminate
                updateNo += 1
            Next
            If updateNo = 0 Then Raise(no, Sub() RaiseEvent OnNoUpdatesFound(Me, EventArgs.Empty))
            If terminate Then
                Dim e As New IclWebUpdateEvents_OnTerminatingEvent
                Raise(no, Sub() RaiseEvent OnTerminating(Me, e))
                If e.canTerminate Then Environment.Exit(0)
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Invoke(Sub() If no = runNo Then RaiseEvent OnError(Me, New IclWebUpdateEvents_OnErrorEvent With {.error = ex.Message}))
        End Try
    End Sub

    ' Downloads the file into the working folder in chunks, with OnDownloadProgress after each.
    Private Sub Download(ByVal no As Integer, ByVal updateNo As Integer, ByVal url As Uri)
        Using response As Net.WebResponse = Net.WebRequest.Create(url).GetResponse(),
              input As IO.Stream = response.GetResponseStream(),
              output As IO.Stream = IO.File.Create(IO.Path.GetFileName(url.LocalPath))
            Dim e As New IclWebUpdateEvents_OnDownloadProgressEvent With {.updateNo = updateNo, .total = CInt(response.ContentLength)}
            Dim buffer(4095) As Byte
            Dim count As Integer = input.Read(buffer, 0, buffer.Length)
            Do While count > 0
                output.Write(buffer, 0, count)
                e.downloaded += count
                Raise(no, Sub() RaiseEvent OnDownloadProgress(Me, e))
                count = input.Read(buffer, 0, buffer.Length)
            Loop
        End Using
    End Sub

    ' Runs the script with the machine's shell in the working folder; an output line holding an error word ends the run.
    Private Sub RunScript(ByVal script As String)
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "WebUpdate.cmd")
        IO.File.WriteAllText(file, script)
        Dim windows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
        Dim shell As New ProcessStartInfo(If(windows, "cmd", "sh"), If(windows, "/c ", "") & """" & file & """")
        shell.UseShellExecute = False
        shell.RedirectStandardOutput = True
        Using process As Process = Process.Start(shell)
            Dim line As String = process.StandardOutput.ReadLine()
            Do While line IsNot Nothing
                For Each word As String In ErrorWords
                    If line.IndexOf(word, StringComparison.OrdinalIgnoreCase) >= 0 Then Throw New Exception(line)
                Next
                line = process.StandardOutput.ReadLine()
            Loop
        End Using
    End Sub
End Class

Public Class UpdateScript
    Public Text As String
End Class

Public Class IclWebUpdateEvents_OnDownloadProgressEvent
    Public updateNo, downloaded, total As Integer
End Class

Public Class IclWebUpdateEvents_OnErrorEvent
    Public [error] As String
End Class

Public Class IclWebUpdateEvents_OnRunUpdateEvent
    Public aNeedTerminate As Boolean
    Public aUpdateScript As New UpdateScript
    Public canRun As Boolean = True
End Class

Public Class IclWebUpdateEvents_OnTerminatingEvent
    Public canTerminate As Boolean = True
End Class
