<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents edtProgress As System.Windows.Forms.TextBox
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents textBox1 As System.Windows.Forms.TextBox
    Friend WithEvents AxclWebUpdate1 As AxclInetSuiteX6.AxclWebUpdate

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.edtProgress = New System.Windows.Forms.TextBox
        Me.label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnStart = New System.Windows.Forms.Button
        Me.textBox1 = New System.Windows.Forms.TextBox
        Me.AxclWebUpdate1 = New AxclInetSuiteX6.AxclWebUpdate
        CType(Me.AxclWebUpdate1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'edtProgress
        '
        Me.edtProgress.Location = New System.Drawing.Point(16, 272)
        Me.edtProgress.Name = "edtProgress"
        Me.edtProgress.ReadOnly = True
        Me.edtProgress.Size = New System.Drawing.Size(432, 20)
        Me.edtProgress.TabIndex = 9
        Me.edtProgress.Text = ""
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(16, 256)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(100, 16)
        Me.label1.TabIndex = 8
        Me.label1.Text = "Progress"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(144, 224)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(104, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(16, 224)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(104, 23)
        Me.btnStart.TabIndex = 6
        Me.btnStart.Text = "Start Update"
        '
        'textBox1
        '
        Me.textBox1.Location = New System.Drawing.Point(16, 8)
        Me.textBox1.Multiline = True
        Me.textBox1.Name = "textBox1"
        Me.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.textBox1.Size = New System.Drawing.Size(432, 200)
        Me.textBox1.TabIndex = 5
        Me.textBox1.Text = "!!!!!!!!!!!!!!!!!!!! UPDATED !!!!!!!!!!!!!!!!!!!!!!!!!" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "This demo retrieves the version information from the website and if there is a newer " & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "version of the application available it will download the update files and run the update." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "You should always run your application using the starter.cmd file and not using the " & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "WebUpdate.exe or VS IDE." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "Also you must have the pkzipc.exe utility installed on your PC." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "You" & _
            " can get the latest version of pkzipc.exe from www.pkware.com" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "You can learn more about the Web Updater functionality from the article available at " & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "http://www.updater-articles.example/articles/article023/webupdater2.asp" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "Press the ""Start Update"" button to begin the Web updating process."
        '
        'AxclWebUpdate1
        '
        Me.AxclWebUpdate1.Enabled = True
        Me.AxclWebUpdate1.Location = New System.Drawing.Point(320, 232)
        Me.AxclWebUpdate1.Name = "AxclWebUpdate1"
        Me.AxclWebUpdate1.OcxState = CType(resources.GetObject("AxclWebUpdate1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxclWebUpdate1.Size = New System.Drawing.Size(24, 24)
        Me.AxclWebUpdate1.TabIndex = 10
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(464, 310)
        Me.Controls.Add(Me.AxclWebUpdate1)
        Me.Controls.Add(Me.edtProgress)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.textBox1)
        Me.Name = "Form1"
        Me.Text = "Web Update Test Application"
        CType(Me.AxclWebUpdate1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
