' Runs ffmpeg on one chosen file using one of three fixed task templates, and reports each outcome
' in a message box. The constructor builds the task list, Load fills the combo box with it, and
' selecting a task shows its description. Browsing for a source uses the task's filter, fills in a
' derived destination path and locks the task choice; the destination can then be picked again.
' Convert checks both paths, puts them into the task's command line, runs ffmpeg synchronously
' and, only on exit code zero, clears the paths and unlocks the task list.
Imports System.IO

Public Class frmmain

    ' Class used to store information about predefined processing tasks
    Private Class VideoTask
        ''' <summary>
        ''' This is a property because the combo box's DisplayMember binds to properties, not to the
        ''' public fields below.
        ''' </summary>
        Public ReadOnly Property DisplayName() As String
            Get
                Return Name
            End Get
        End Property
        Public Name As String
        Public Description As String
        Public CommandLine As String
        ''' <summary>
        ''' Filter is used by the open dialog for sources; DstFilter is used by the save dialog for
        ''' outputs.
        ''' </summary>
        Public Filter As String
        ''' <summary>
        ''' A suffix added to the file's base name; #EXTENSION# in it stands for the file's own
        ''' extension, dot included.
        ''' </summary>
        Public Extension As String
        Public DstFilter As String

        Public Sub New(ByVal szName As String, ByVal szDesc As String, ByVal szCommandLine As String, ByVal szFilter As String, ByVal szExt As String, ByVal szDstFilter As String)
            Name = szName
            Description = szDesc
            CommandLine = szCommandLine
            Filter = szFilter
            Extension = szExt
            DstFilter = szDstFilter
        End Sub

        Public Function GetDestinationFilename(ByVal szFilename As String) As String
            ' For example, C:\v\clip.mov with .indexed#EXTENSION# gives C:\v\clip.indexed.mov, and
            ' C:\v\clip.avi with %05d.png gives C:\v\clip%05d.png, an ffmpeg image2 numbering
            ' pattern.
            Dim extension_ As String = Extension.Replace("#EXTENSION#", Path.GetExtension(szFilename))
            Return Path.GetDirectoryName(szFilename) & "\" & Path.GetFileNameWithoutExtension(szFilename) & extension_
        End Function

        Public Function GetArguments(ByVal src As String, ByVal dst As String) As String
            Dim arguments_ As String = CommandLine
            ' Plain text substitution; the templates already wrap both placeholders in double
            ' quotes, so paths with spaces stay one argument.
            arguments_ = arguments_.Replace("#SOURCE#", src)
            arguments_ = arguments_.Replace("#DESTINATION#", dst)
            Return arguments_
        End Function
    End Class

    Private m_Tasks As VideoTask()

    Public Sub New()
        ' The combo box shows the tasks in this order, so the first one is selected on load. Each
        ' command line starts with -y, so ffmpeg overwrites an existing destination without
        ' asking.
        m_Tasks = {New VideoTask("索引 MOV 和 MP4 录制文件", "把 MOV 和 MP4 源文件索引为适合剪辑的格式。", "-y -i ""#SOURCE#"" -vcodec copy -acodec copy ""#DESTINATION#""", "Video Files|*.mp4;*.mov", ".indexed#EXTENSION#", "Video Files|*.mp4;*.mov"), _
                   New VideoTask("创建图像序列", "从含 Alpha 通道的源文件创建图像序列。", "-y -i ""#SOURCE#"" -an -f image2 ""#DESTINATION#""", "Video Files with Alpha|*.avi;*.mov", "%05d.png", "PNG Files|*.png"), _
                   New VideoTask("修复 vMix AVI", "修复在某些剪辑软件中无法正常打开的 vMix AVI 文件。", "-y -i ""#SOURCE#"" -vcodec copy -acodec copy ""#DESTINATION#""", "Video Files|*.avi", ".repaired#EXTENSION#", "Video Files|*.avi")}
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub cmdBrowseSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseSource.Click
        Using openDialog_ As New OpenFileDialog()
            Dim selectedTask_ As VideoTask = DirectCast(cboTask.SelectedItem, VideoTask)
            If selectedTask_ Is Nothing Then
                Return
            End If
            openDialog_.Filter = selectedTask_.Filter
            openDialog_.CheckFileExists = True
            openDialog_.CheckPathExists = True
            If openDialog_.ShowDialog() <> DialogResult.OK Then
                Return
            End If
            txtSource.Text = openDialog_.FileName
            txtDest.Text = selectedTask_.GetDestinationFilename(openDialog_.FileName)
            ' Lock the task until the source is converted, so the destination name and the filters
            ' stay matched to the task the source was picked for.
            cboTask.Enabled = False
        End Using
    End Sub

    Private Sub cmdDest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDest.Click
        Dim selectedTask_ As VideoTask = DirectCast(cboTask.SelectedItem, VideoTask)
        If selectedTask_ Is Nothing Then
            Return
        End If
        Using SaveDialog As New SaveFileDialog()
            SaveDialog.Filter = selectedTask_.DstFilter
            If SaveDialog.ShowDialog() <> DialogResult.OK Then
                Return
            End If
            ' The chosen name also goes through GetDestinationFilename, so the task's suffix is
            ' added to it.
            txtDest.Text = selectedTask_.GetDestinationFilename(SaveDialog.FileName)
        End Using
    End Sub

    Private Sub cmdConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConvert.Click
        Try
            If txtSource.Text = txtDest.Text Then
                _Error("源文件与输出文件不能相同")
                Return
            End If
            If Not File.Exists(txtSource.Text) Then
                _Error("源文件不存在。")
                Return
            End If
            Dim selectedTask_ As VideoTask = DirectCast(cboTask.SelectedItem, VideoTask)
            If selectedTask_ Is Nothing Then
                _Error("未选择任务。")
                Return
            End If
            ' Do conversion
            Dim startInfo_ As New ProcessStartInfo()
            ' Looks for ffmpeg.exe in the streaming folder beside the application and falls back
            ' to ffmpeg2.exe; if neither exists, starting the process throws and the Catch below
            ' reports it.
            startInfo_.FileName = My.Application.Info.DirectoryPath & "\streaming\ffmpeg.exe"
            If Not File.Exists(startInfo_.FileName) Then
                startInfo_.FileName = My.Application.Info.DirectoryPath & "\streaming\ffmpeg2.exe"
            End If
            startInfo_.Arguments = selectedTask_.GetArguments(txtSource.Text, txtDest.Text)
            Using ffmpeg_ As Process = Process.Start(startInfo_)
                ' Waits on the UI thread, so the form does not respond until ffmpeg finishes.
                ffmpeg_.WaitForExit()
                ' On a non-zero exit the paths stay filled and the task list stays locked, so the
                ' same conversion can be retried.
                If ffmpeg_.ExitCode <> 0 Then
                    _Error("处理文件时出错：" & ffmpeg_.ExitCode)
                    Return
                End If
            End Using
            ' After clearing, both boxes are empty and equal, so another Convert is rejected until
            ' a new source is chosen, for this task or another.
            txtSource.Text = ""
            txtDest.Text = ""
            cboTask.Enabled = True
            MsgBox("转换完成！", MsgBoxStyle.Information)
        Catch ex As Exception
            ' Any exception, including a failure to start ffmpeg, is shown as a message and leaves
            ' the form as it was.
            _Error(ex.Message)
        End Try
    End Sub

    Private Sub _Error(ByVal message As String)
        MsgBox(message, MsgBoxStyle.Critical)
    End Sub

    Private Sub cboTask_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTask.SelectedIndexChanged
        Dim selectedTask_ As VideoTask = DirectCast(cboTask.SelectedItem, VideoTask)
        If selectedTask_ Is Nothing Then
            lblInfo.Text = ""
            Return
        End If
        lblInfo.Text = selectedTask_.Description
    End Sub

    Private Sub frmmain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboTask.Items.Clear()
        cboTask.DisplayMember = "DisplayName"
        ' These are the same VideoTask instances, so every handler can cast SelectedItem back to
        ' VideoTask.
        cboTask.Items.AddRange(m_Tasks)
        cboTask.SelectedIndex = 0 ' NB: this call triggers the display of the task description
    End Sub

End Class
