Imports System.IO
Imports vMixMediaConverter
Imports vMixCodecLibraryNet

''' <summary>Small AVI files made with ffmpeg, one broken file, and an output folder.</summary>
Public Class MediaFixture
    Implements IDisposable

    ''' <summary>
    ''' A GUID in the name gives each fixture its own folder. OutputFolder sits inside it, so
    ''' Dispose removes both.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "mediaconverter-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly OutputFolder As String = Path.Combine(Folder, "out")

    Public Sub New()
        ' CreateDirectory makes Folder as well as its out subfolder.
        Directory.CreateDirectory(OutputFolder)
        For Each name As String In {"a", "b"}
            ' Makes two one-second 160x120 MJPEG clips with PCM sound, a.avi and b.avi.
            Run("ffmpeg", "-v error -f lavfi -i testsrc=size=160x120:rate=25:duration=1 -f lavfi -i sine=duration=1 -c:v mjpeg -c:a pcm_s16le " & File(name & ".avi"))
        Next
        ' A twenty-second 1280x720 clip, long enough for the cancel test to catch it while
        ' running.
        Run("ffmpeg", "-v error -f lavfi -i testsrc=size=1280x720:rate=25:duration=20 -c:v mpeg4 -q:v 10 " & File("long.avi"))
        ' A file holding only text, for the invalid-file row.
        IO.File.WriteAllText(File("broken.avi"), "RIFF but not a video")
        ' The same file under a name that differs only in letter case.
        Run("ln", "-s a.avi " & File("A.AVI"))
    End Sub

    Public Function File(ByVal name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    ''' <summary>
    ''' Runs a tool found on PATH and returns its standard output with whitespace trimmed. Output is
    ''' read to the end before WaitForExit so a full pipe cannot stall the child; standard error is
    ''' not captured.
    ''' </summary>
    Public Shared Function Run(ByVal tool As String, ByVal arguments As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo(tool, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class

Public Class FrmMainTests
    Implements IClassFixture(Of MediaFixture)

    Private ReadOnly m As MediaFixture
    ''' <summary>
    ''' The program's shared default settings object: values one test writes are seen by later
    ''' tests. Start resets LastOutputFolder for that reason.
    ''' </summary>
    Private ReadOnly Settings As Global.vMixMediaConverter.My.MySettings = Global.vMixMediaConverter.My.MySettings.Default

    Public Sub New(ByVal media As MediaFixture)
        m = media
    End Sub

    ' ---- helpers: drive the window and answer its dialogs ----

    Private Function Start(Optional ByVal outputFolder As String = "") As frmmain
        ' Set before the form is built so the form can read it when it loads. The default empty
        ' string means no output folder.
        Settings.LastOutputFolder = outputFolder
        Dim f As New frmmain()
        f.Show()
        ' Lets the newly shown form process its pending messages before the test touches it.
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' A depth-first search, checking each control before its children. It returns the first
    ''' control of type T that passes match, or Nothing.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal root As Control, ByVal match As Func(Of T, Boolean)) As T
        For Each c As Control In root.Controls
            If TypeOf c Is T AndAlso match(DirectCast(c, T)) Then Return DirectCast(c, T)
            Dim inner As T = Find(c, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Clicks, and answers the modal dialog the click opens from a timer.</summary>
    Private Shared Sub ClickAndAnswer(ByVal click As Action, ByVal answer As Action(Of Form))
        ' The dialog is modal, so click() does not return until answer closes it. The timer ticks
        ' inside that modal loop every 200 ms, waits for a visible form other than frmmain, then
        ' stops and answers once.
        Using t As New Timer() With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) TypeOf x IsNot frmmain AndAlso x.Visible)
                                   If dialog Is Nothing Then Exit Sub
                                   t.Stop()
                                   answer(dialog)
                               End Sub
            t.Start()
            click()
        End Using
    End Sub

    Private Shared Sub PressButton(ByVal dialog As Form, ByVal text As String)
        Find(Of Button)(dialog, Function(b) b.Text = text).PerformClick()
    End Sub

    Private Sub AddFiles(ByVal f As frmmain, ParamArray names() As String)
        ClickAndAnswer(AddressOf f.cmdAdd.PerformClick,
                       Sub(dialog)
                           ' The editable combo is the file-name box. Each full path is wrapped in
                           ' double quotes and the paths are joined by spaces, so one Open adds
                           ' them all.
                           Find(Of ComboBox)(dialog, Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = String.Join(" ", names.Select(Function(n) """" & m.File(n) & """"))
                           PressButton(dialog, "Open")
                       End Sub)
    End Sub

    ''' <summary>Opens the folders down to folder in the browse dialog's tree, selects it and presses OK.</summary>
    Private Shared Sub ChooseFolder(ByVal dialog As Form, ByVal folder As String)
        Dim tree As TreeView = Find(Of TreeView)(dialog, Function(x) True)
        ' The search starts among the children of the tree's first root node.
        tree.SelectedNode = OpenDownTo(tree.Nodes(0).Nodes, folder)
        PressButton(dialog, "OK")
    End Sub

    Private Shared Function OpenDownTo(ByVal nodes As TreeNodeCollection, ByVal folder As String) As TreeNode
        For Each n As TreeNode In nodes
            ' RealPath is read by reflection from the node's own type.
            Dim p As String = CStr(n.GetType().GetProperty("RealPath").GetValue(n))
            If p = folder Then Return n
            If p = "MyComputer://" OrElse folder.StartsWith(p.TrimEnd("/"c) & "/") Then
                n.Expand()
                Dim found As TreeNode = OpenDownTo(n.Nodes, folder)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pumps messages every 20 ms until condition holds or the given seconds pass. The final Assert
    ''' evaluates condition once more and fails with "timed out".
    ''' </summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer)
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition() AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(condition(), "timed out")
    End Sub

    ''' <summary>Lets a finished worker post its last DoCompleted before the form goes.</summary>
    Private Shared Sub Finish(ByVal f As frmmain)
        ' Always waits a full second, pumping messages so the worker's last completion post runs
        ' before Close.
        Dim until As Date = Now.AddSeconds(1)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        f.Close()
    End Sub

    Private Shared Function Column(ByVal f As frmmain, ByVal index As Integer) As String()
        ' Returns the text of one subitem from every row, in list order.
        Return f.lstItems.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(index).Text).ToArray()
    End Function

    Private Shared Function ProResProfile(ByVal file As String) As String
        ' Prints codec_name and profile of the first video stream, then format_name on a second
        ' line, as CSV without keys.
        Return MediaFixture.Run("ffprobe", "-v error -select_streams v:0 -show_entries stream=codec_name,profile:format=format_name -of csv=p=0 " & """" & file & """")
    End Function

    ' ---- one test per job ----

    <Fact>
    Public Sub AddFiles_ShowsRows_MarksBrokenRed_SkipsSameFileInOtherCase()
        Dim f As frmmain = Start()
        AddFiles(f, "a.avi", "broken.avi")

        Assert.Equal({"a.avi", "broken.avi"}, Column(f, 0))
        ' Column 1 holds the duration, column 2 includes the frame size and column 3 the status.
        ' The broken file gets the invalid status and a red row.
        Assert.Equal("00:00:01", Column(f, 1)(0))
        Assert.Contains("160x120", Column(f, 2)(0))
        Assert.Equal({"等待", "无效文件"}, Column(f, 3))
        Assert.NotEqual(Color.Red, f.lstItems.Items(0).ForeColor)
        Assert.Equal(Color.Red, f.lstItems.Items(1).ForeColor)

        ' A.AVI is a link to a.avi, so only b.avi is added.
        AddFiles(f, "A.AVI", "b.avi")
        Assert.Equal({"a.avi", "broken.avi", "b.avi"}, Column(f, 0))
        f.Close()
    End Sub

    <Fact>
    Public Sub Remove_AsksFirst_NoKeepsRows_YesRemovesSelected()
        Dim f As frmmain = Start()
        AddFiles(f, "a.avi", "b.avi")
        f.lstItems.Items(0).Selected = True

        ' Remove asks first: No keeps both rows, and Yes removes the selected first row.
        ClickAndAnswer(AddressOf f.cmdRemove.PerformClick, Sub(d) PressButton(d, "No"))
        Assert.Equal(2, f.lstItems.Items.Count)

        ClickAndAnswer(AddressOf f.cmdRemove.PerformClick, Sub(d) PressButton(d, "Yes"))
        Assert.Equal({"b.avi"}, Column(f, 0))
        f.Close()
    End Sub

    <Fact>
    Public Sub Profile_IsSaved_AndSelectedAfterRestart()
        Dim f As frmmain = Start()
        f.cboProfile.SelectedItem = "proresHQ"
        ' Closing is expected to persist the profile. Reload then drops in-memory values and reads
        ' back what was saved.
        f.Close()

        Settings.Reload()
        f = Start()
        Assert.Equal("proresHQ", f.cboProfile.SelectedItem)
        f.Close()
    End Sub

    <Fact>
    Public Sub OutputFolder_TickBrowses_KeptAfterRestart_UntickClears()
        Dim f As frmmain = Start()
        ClickAndAnswer(Sub() f.chkSpecifyOutputFolder.Checked = True, Sub(d) ChooseFolder(d, m.OutputFolder))
        Assert.Equal(m.OutputFolder, f.txtOutputFolder.Text)
        f.Close()
        ' What My.Application does when the program ends.
        Settings.Save()

        Settings.Reload()
        ' Passes the saved folder so Start does not blank it.
        f = Start(Settings.LastOutputFolder)
        Assert.True(f.chkSpecifyOutputFolder.Checked)
        Assert.Equal(m.OutputFolder, f.txtOutputFolder.Text)

        ' Unticking clears both the setting and the box at once, without a Save.
        f.chkSpecifyOutputFolder.Checked = False
        Assert.Equal("", Settings.LastOutputFolder)
        Assert.Equal("", f.txtOutputFolder.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub Convert_WritesProResOfChosenProfile_InFolderOrBesideSource_SkipsInvalid()
        Dim f As frmmain = Start()
        AddFiles(f, "a.avi", "broken.avi", "b.avi")
        f.cboProfile.SelectedItem = "prores422"
        ' Ticking the box opens the folder browser, which is answered with the fixture's out
        ' folder.
        ClickAndAnswer(Sub() f.chkSpecifyOutputFolder.Checked = True, Sub(d) ChooseFolder(d, m.OutputFolder))

        f.cmdConvert.PerformClick()
        ' While a conversion runs, the button shows its cancel caption and Add is disabled. The
        ' run is over when the start caption returns.
        Assert.Equal("取消转换", f.cmdConvert.Text)
        Assert.False(f.cmdAdd.Enabled)
        WaitFor(Function() f.cmdConvert.Text = "开始转换", 60)

        Assert.True(f.cmdAdd.Enabled AndAlso f.cboProfile.Enabled)
        Assert.Equal({"完成", "无效文件", "完成"}, Column(f, 3))
        ' prores422 gives the ffprobe profile Standard in a mov container named after the source.
        ' broken.avi gets no output.
        Assert.StartsWith("prores,Standard" & vbLf & """mov,", ProResProfile(Path.Combine(m.OutputFolder, "a.mov")))
        Assert.True(File.Exists(Path.Combine(m.OutputFolder, "b.mov")))
        Assert.False(File.Exists(Path.Combine(m.OutputFolder, "broken.mov")))

        ' Unticked: beside the source.
        f.chkSpecifyOutputFolder.Checked = False
        ' With the box unticked, a.mov is written next to a.avi in the fixture folder.
        f.cmdConvert.PerformClick()
        WaitFor(Function() f.cmdConvert.Text = "开始转换", 60)
        Assert.StartsWith("prores,Standard", ProResProfile(m.File("a.mov")))
        ' Uses Finish rather than Close so the worker's last completion is handled first.
        Finish(f)
    End Sub

    <Fact>
    Public Sub Cancel_StopsRunningConversion_AndGivesControlsBack()
        Dim f As frmmain = Start()
        AddFiles(f, "long.avi")
        f.cmdConvert.PerformClick()
        ' Waits until the row shows a percentage, so the second click cancels a conversion in
        ' progress.
        WaitFor(Function() Column(f, 3)(0).EndsWith("%"), 30)

        ' The caption and controls come back at once, while the row turns to the cancelled status
        ' later. No long.mov may remain.
        f.cmdConvert.PerformClick()
        Assert.Equal("开始转换", f.cmdConvert.Text)
        Assert.True(f.cmdAdd.Enabled)
        WaitFor(Function() Column(f, 3)(0) = "已取消", 30)
        Assert.False(File.Exists(m.File("long.mov")))
        Finish(f)
    End Sub

    ' ---- rules the jobs rest on ----

    <Fact>
    Public Sub ConvertTask_CancelWhenIdleIsHarmless_ErrorsEndInProgress()
        ' Convert is called directly and is expected to be done on return, so Progress can be
        ' checked straight after.
        Dim task As New ConvertTask(m.File("b.avi"))
        ' Cancel before any conversion must not throw or affect the next Convert.
        task.Cancel()
        ' A folder that does not exist leaves Progress starting with the error text.
        task.Convert(VCProResProfile.proresProxy_lt, Path.Combine(m.Folder, "missing"))
        Assert.StartsWith("错误", task.Progress)

        ' An empty folder writes beside the source. The same task object is reused after the
        ' failure.
        task.Convert(VCProResProfile.proresProxy_lt, "")
        Assert.Equal("完成", task.Progress)
        Assert.StartsWith("prores,Proxy", ProResProfile(m.File("b.mov")))
    End Sub
End Class
