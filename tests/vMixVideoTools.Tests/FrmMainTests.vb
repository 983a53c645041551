Imports System.IO
Imports System.Reflection

''' <summary>
''' Drives frmmain as the program builds it, shown under Xvfb. The dialogs it opens are answered from a
''' timer: a file dialog gets a name typed in and its Open/Save button pressed; a message box is read and closed.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' A new instance is built per test, so each test gets a fresh form and folder. m_Messages
    ''' collects the text of every message box a test's clicks produce, in order.
    ''' </summary>
    Private ReadOnly m_Form As New vMixVideoTools.frmmain()
    Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "vMixVideoTools.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_Messages As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(m_Dir)
        ' Shown so its dialogs open over it as they would for a user.
        m_Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also takes away a dialog a failed test left open, so the next test does not hang on it.
        For Each form_ As Form In Application.OpenForms.Cast(Of Form).ToArray()
            form_.Dispose()
        Next
        ' Removes the folder along with every clip and output written to it.
        Directory.Delete(m_Dir, True)
    End Sub

    ' Clicks the button; a dialog it opens gets fileName, a message box is recorded in m_Messages and closed.
    Private Sub Click(ByVal button As Button, Optional ByVal fileName As String = Nothing)
        ' The timer keeps ticking until the button's click returns. One click can therefore answer
        ' a file dialog and then record a message box.
        Using timer_ As New Timer With {.Interval = 100}
            AddHandler timer_.Tick, Sub()
                                        ' Copied with ToArray because closing a form changes the
                                        ' collection during the loop.
                                        For Each form_ As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                            ' A form with a private msgbox_text field is taken as
                                            ' a message box. Its text is recorded before Close.
                                            Dim text_ As FieldInfo = form_.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                            If text_ IsNot Nothing Then
                                                m_Messages.Add(CStr(text_.GetValue(form_)))
                                                form_.Close()
                                            ElseIf form_.GetType().Name = "DialogForm" Then
                                                Dim controls_ As List(Of Control) = AllControls(form_)
                                                ' Only a plain ComboBox in DropDown style counts as
                                                ' the file-name box; derived combo types are passed
                                                ' over.
                                                controls_.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                                ' Presses whichever of Open or Save the dialog has.
                                                controls_.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                                            End If
                                        Next
                                    End Sub
            timer_.Start()
            button.PerformClick()
        End Using
    End Sub

    Private Shared Function AllControls(ByVal parent As Control) As List(Of Control)
        ' Flattens the control tree, each parent before its children.
        Dim all_ As New List(Of Control)
        For Each child_ As Control In parent.Controls
            all_.Add(child_)
            all_.AddRange(AllControls(child_))
        Next
        Return all_
    End Function

    ' Makes a one-second test clip with Debian's ffmpeg.
    Private Function MakeClip(ByVal name As String, ByVal codecArgs As String) As String
        Dim file_ As String = Path.Combine(m_Dir, name)
        ' testsrc at 5 frames per second for 1 second gives five 64x48 frames. -y overwrites, and
        ' codecArgs go before the quoted output path. The path is returned whether or not ffmpeg
        ' succeeded.
        Using ffmpeg_ As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i testsrc=size=64x48:rate=5 -t 1 " & codecArgs & " """ & file_ & """") With {.UseShellExecute = False})
            ffmpeg_.WaitForExit()
        End Using
        Return file_
    End Function

    <Fact>
    Public Sub ChoosingATaskShowsItsDescription()
        Dim descriptions_ As String() = {"把 MOV 和 MP4 源文件索引为适合剪辑的格式。", "从含 Alpha 通道的源文件创建图像序列。", "修复在某些剪辑软件中无法正常打开的 vMix AVI 文件。"}
        ' Counting down means each assignment changes the index from the one before.
        Assert.Equal(3, m_Form.cboTask.Items.Count)
        For i As Integer = 2 To 0 Step -1
            m_Form.cboTask.SelectedIndex = i
            Assert.Equal(descriptions_(i), m_Form.lblInfo.Text)
        Next
    End Sub

    <Fact>
    Public Sub BrowsingASourceNamesTheDestinationFromTheTemplate()
        Dim source_ As String = Path.Combine(m_Dir, "x.avi")
        File.WriteAllText(source_, "")
        ' Task 1 builds an image sequence: the source folder, the source name without extension,
        ' then %05d.png.
        m_Form.cboTask.SelectedIndex = 1
        Click(m_Form.cmdBrowseSource, source_)
        Assert.Equal(source_, m_Form.txtSource.Text)
        Assert.Equal(m_Dir & "\x%05d.png", m_Form.txtDest.Text)
        ' A browsed source locks the task choice.
        Assert.False(m_Form.cboTask.Enabled)
    End Sub

    <Fact>
    Public Sub BrowsingADestinationAppliesTheTemplate()
        ' With the task the form starts with, out.mov becomes out.indexed.mov.
        Click(m_Form.cmdDest, Path.Combine(m_Dir, "out.mov"))
        Assert.Equal(m_Dir & "\out.indexed.mov", m_Form.txtDest.Text)
    End Sub

    <Fact>
    Public Sub ConvertRunsFFmpegAndClearsTheBoxes()
        ' Each job names a task, a clip made for it, and the output whose presence proves it ran.
        ' b00005.png is the fifth frame of the five-frame clip.
        Dim jobs_ = {New With {.Task = 0, .Source = MakeClip("a.mp4", "-c:v mpeg4"), .Dest = "\a.indexed.mp4", .Output = "a.indexed.mp4"},
                     New With {.Task = 1, .Source = MakeClip("b.mov", "-vf format=rgba -c:v qtrle"), .Dest = "\b%05d.png", .Output = "b00005.png"},
                     New With {.Task = 2, .Source = MakeClip("c.avi", "-c:v mpeg4"), .Dest = "\c.repaired.avi", .Output = "c.repaired.avi"}}
        For Each job_ In jobs_
            m_Form.cboTask.SelectedIndex = job_.Task
            ' A browsed source locks the task until it is converted.
            If job_.Task = 0 Then Click(m_Form.cmdBrowseSource, job_.Source) Else m_Form.txtSource.Text = job_.Source
            ' The destination is typed directly, joined to the folder with a backslash.
            m_Form.txtDest.Text = m_Dir & job_.Dest
            Click(m_Form.cmdConvert)
            ' Success shows a message, clears both boxes and unlocks the task.
            Assert.Equal("转换完成！", m_Messages.Last())
            Assert.Equal("", m_Form.txtSource.Text & m_Form.txtDest.Text)
            Assert.True(m_Form.cboTask.Enabled)
            Assert.True(New FileInfo(Path.Combine(m_Dir, job_.Output)).Length > 0, job_.Output)
        Next
        ' The qtrle clip was made from RGBA frames, so the first PNG frame must keep an alpha
        ' channel.
        Using frame_ As New Bitmap(Path.Combine(m_Dir, "b00001.png"))
            Assert.True(Image.IsAlphaPixelFormat(frame_.PixelFormat))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertReportsItsErrors()
        Dim bad_ As String = Path.Combine(m_Dir, "bad.mp4")
        File.WriteAllText(bad_, "not a video")
        ' Three failures: a source equal to its destination, a missing source, and a file ffmpeg
        ' cannot read. Each failure leaves the source box as it was.
        For Each pair_ As String() In {New String() {bad_, bad_}, New String() {m_Dir & "\none.mp4", m_Dir & "\none.indexed.mp4"}, New String() {bad_, m_Dir & "\bad.indexed.mp4"}}
            m_Form.txtSource.Text = pair_(0)
            m_Form.txtDest.Text = pair_(1)
            Click(m_Form.cmdConvert)
            Assert.Equal(pair_(0), m_Form.txtSource.Text)
        Next
        ' The messages arrive in the order of the pairs above, and the last one ends with 1.
        Assert.Equal({"源文件与输出文件不能相同", "源文件不存在。", "处理文件时出错：1"}, m_Messages)
    End Sub

End Class
