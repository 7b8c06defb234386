''' <summary>
''' A form drives a web update component. The Start button begins a check, and the component's
''' events report progress, errors or "no updates" into a status box. Updates that need the program
''' closed are not run; their script text is appended to a starter command file instead. That file
''' is deleted on load, so each session builds it from empty, and every close adds a line that
''' starts WebUpdate.exe.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    <STAThread()> _
    Shared Sub Main()
        System.Windows.Forms.Application.Run(New Form1())
    End Sub

#Region "Form's procedures"

    ''' <summary>
    ''' Relative path, so it resolves against the process's current working directory.
    ''' </summary>
    Dim starterFile As String = "starter.cmd"

    Private Sub SetStatus(ByVal text As String)
        edtProgress.Text = text
    End Sub

    ''' <summary>
    ''' Reopens the file in append mode on each call, creating it if absent, so lines pile up until
    ''' the next load deletes it.
    ''' </summary>
    Private Sub AddUpdateScript(ByVal script As String)
        Dim fs As IO.StreamWriter
        fs = IO.File.AppendText(starterFile)
        fs.WriteLine(script)
        fs.Close()
    End Sub

#End Region

#Region "Form's event handlers"

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        SetStatus("Checking for new updates...")
        AxclWebUpdate1.Start()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        AxclWebUpdate1.Stop()
    End Sub

    Private Sub axclWebUpdate1_OnDownloadProgress(ByVal sender As Object, ByVal e As AxclInetSuiteX6.IclWebUpdateEvents_OnDownloadProgressEvent) Handles AxclWebUpdate1.OnDownloadProgress
        ' The update number is shown 1-based; e.g. updateNo 0, downloaded 512, total 2048 gives
        ' "Downloading 1 update: 25 % completed...".
        SetStatus(String.Format("Downloading {0} update: {1} % completed...", e.updateNo + 1, CInt((e.downloaded * 100) / e.total)))
    End Sub

    Private Sub axclWebUpdate1_OnError(ByVal sender As Object, ByVal e As AxclInetSuiteX6.IclWebUpdateEvents_OnErrorEvent) Handles AxclWebUpdate1.OnError
        SetStatus("Cannot download data from the web! " & """" & e.error & """" & " error occured.")
    End Sub

    Private Sub axclWebUpdate1_OnNoUpdatesFound(ByVal sender As Object, ByVal e As System.EventArgs) Handles AxclWebUpdate1.OnNoUpdatesFound
        SetStatus("There are no new updates available.")
    End Sub

    Private Sub axclWebUpdate1_OnRunUpdate(ByVal sender As Object, ByVal e As AxclInetSuiteX6.IclWebUpdateEvents_OnRunUpdateEvent) Handles AxclWebUpdate1.OnRunUpdate
        ' Setting canRun to False stops the component from running a script that needs the program
        ' closed, after its text is saved.
        If e.aNeedTerminate Then
            AddUpdateScript(e.aUpdateScript.Text)
            e.canRun = False
        End If
    End Sub

    Private Sub axclWebUpdate1_OnTerminating(ByVal sender As Object, ByVal e As AxclInetSuiteX6.IclWebUpdateEvents_OnTerminatingEvent) Handles AxclWebUpdate1.OnTerminating
        ' The Yes/No answer becomes canTerminate, and only Yes appends the restart line.
        e.canTerminate = _
            MessageBox.Show("To apply the update you need to close the application. Do you want to close ?", _
            "Terminating", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes
        If e.canTerminate Then
            AddUpdateScript("start WebUpdate.exe")
        End If
    End Sub

#End Region

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AxclWebUpdate1.ErrorWords.Add("fatal")
        AxclWebUpdate1.ErrorWords.Add("failed")
        AxclWebUpdate1.ErrorWords.Add("error")

        ' Clears scripts left by an earlier session.
        If IO.File.Exists(starterFile) Then
            IO.File.Delete(starterFile)
        End If
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' This runs on every close, whether or not an update script was saved.
        AddUpdateScript("start WebUpdate.exe")
    End Sub


End Class
