' Provides a form for converting a list of AVI files to ProRes with the codec library, one after
' another on a thread-pool worker. Files are added as ConvertTask objects, each stored in the Tag
' of a ListView row. cmdConvert_Click hands a snapshot of those tasks to the worker, and the
' worker reports back through the ProgressChanged handler and BeginInvoke. m_Converting, m_Run and
' m_CurrentTask are shared between the UI thread and the worker. The chosen profile and output
' folder persist in My.Settings.
Imports vMixCodecLibraryNet
Imports GraphicsUI

Public Class frmmain
    ''' <summary>
    ''' The worker assigns this field, and WithEvents moves the ProgressChanged handler to each task
    ''' as it becomes current.
    ''' </summary>
    Private WithEvents m_CurrentTask As ConvertTask
    ''' <summary>
    ''' Set on the UI thread. The worker reads it after each task to see whether the run was
    ''' cancelled.
    ''' </summary>
    Private m_Converting As Boolean = False
    ' Counts the runs, so a cancelled run's worker knows that a new run has begun.
    Private m_Run As Integer = 0

    Private Sub frmmain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ThemeManager.SetupForm(Me)

            lstItems.BackColor = ThemeManager.Theme.LightBackground

            ' The library path is set before the libraries are loaded.
            LibraryUtils.SetDefaultLibraryPath()
            vMixCodecLibrary.LoadLibraries()

            ' Copies settings from an earlier install once, then saves the flag so the copy does
            ' not happen again.
            If Not My.Settings.Upgraded Then
                My.Settings.Upgrade()

                My.Settings.Upgraded = True
                My.Settings.Save()
            End If

            FillProfile(CType(My.Settings.LastQuality, VCProResProfile))
            ConfigureOutputFolder()
        Catch ex As Exception
            ' Any load failure ends the application after the message, so the form never shows
            ' half set up.
            ShowError(ex, "加载")
            End
        End Try
    End Sub

    Private Sub ConfigureOutputFolder()
        ' Setting Checked to True raises CheckedChanged, but the text is already filled, so no
        ' browse dialog opens. If Checked was already False, no event fires, so the UI is updated
        ' explicitly below.
        If Not String.IsNullOrEmpty(My.Settings.LastOutputFolder) Then
            txtOutputFolder.Text = My.Settings.LastOutputFolder
            chkSpecifyOutputFolder.Checked = True
        Else
            chkSpecifyOutputFolder.Checked = False
        End If

        UpdateOutputFolderUI()
    End Sub

    ''' <summary>
    ''' Fills the combo with enum names. Setting SelectedIndex raises
    ''' cboProfile_SelectedIndexChanged, which saves the profile again.
    ''' </summary>
    Private Sub FillProfile(ByVal selected As VCProResProfile)
        cboProfile.Items.Clear()

        For Each profile As VCProResProfile In [Enum].GetValues(GetType(VCProResProfile))
            cboProfile.Items.Add(profile.ToString())

            If profile = selected Then
                cboProfile.SelectedIndex = cboProfile.Items.Count - 1
            End If
        Next

        ' A stored value that matches no enum member falls back to the first entry.
        If cboProfile.SelectedIndex = -1 Then
            cboProfile.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Maps the selected text back to the enum by name. If no name matches, for example when
    ''' nothing is selected, it returns proresProxy_lt.
    ''' </summary>
    Public Function GetProfile() As VCProResProfile
        For Each profile As VCProResProfile In [Enum].GetValues(GetType(VCProResProfile))
            If CStr(cboProfile.SelectedItem) = profile.ToString() Then
                Return profile
            End If
        Next

        Return VCProResProfile.proresProxy_lt
    End Function

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            Using dlg As New OpenFileDialog()
                dlg.Multiselect = True
                dlg.ShowReadOnly = False
                dlg.Filter = "vMix AVI Files (*.avi)|*.avi"

                If dlg.ShowDialog() = DialogResult.OK Then
                    lstItems.BeginUpdate()

                    For Each szFilename As String In dlg.FileNames
                        ' A file already in the list is skipped, compared case-insensitively.
                        If Not IsTaskInList(szFilename) Then
                            Dim task As New ConvertTask(szFilename)

                            Dim item As ListViewItem = lstItems.Items.Add(task.Name)
                            item.Tag = task
                            ' Column order is Name, Duration, Information, Progress, so
                            ' UpdateProgress finds progress at sub-item 3.
                            item.SubItems.Add(task.Duration.ToString())
                            item.SubItems.Add(task.Information)
                            item.SubItems.Add(task.Progress)

                            ' Invalid tasks stay in the list in red, but the worker skips them.
                            If task.IsInvalid Then
                                item.ForeColor = Color.Red
                            End If
                        End If
                    Next

                    lstItems.EndUpdate()
                End If
            End Using
        Catch ex As Exception
            ShowError(ex, "添加")
        End Try
    End Sub

    Private Function IsTaskInList(ByVal szFilename As String) As Boolean
        For Each item As ListViewItem In lstItems.Items
            Dim task As ConvertTask = DirectCast(item.Tag, ConvertTask)

            If task.Filename.ToLower() = szFilename.ToLower() Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Sub ShowError(ByVal ex As Exception, ByVal source As String)
        MsgBox(ex.Message + vbCrLf + "Source: " + source, MsgBoxStyle.Critical)
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        If lstItems.SelectedItems.Count > 0 AndAlso MsgBox("移除 " + CStr(lstItems.SelectedItems.Count) + " 个文件？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            lstItems.BeginUpdate()

            For Each item As ListViewItem In lstItems.SelectedItems
                lstItems.Items.Remove(item)
            Next

            lstItems.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' cmdConvert is left enabled here because it doubles as the cancel button during a run.
    ''' </summary>
    Private Sub EnableDisableUI(ByVal enabled As Boolean)
        cmdAdd.Enabled = enabled
        cmdRemove.Enabled = enabled
        cboProfile.Enabled = enabled
        lblQuality.Enabled = enabled
        chkSpecifyOutputFolder.Enabled = enabled
        cmdBrowseOutputFolder.Enabled = enabled
    End Sub

    Private Sub cmdConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConvert.Click
        ' Cancels the running task and resets the UI at once. The worker then stops after Convert
        ' returns.
        If m_Converting Then
            If m_CurrentTask IsNot Nothing Then
                m_CurrentTask.Cancel()
            End If

            DoCompleted()
        Else
            m_Converting = True
            ' Example: run 1 is cancelled and a new run starts, so m_Run becomes 2. The old worker
            ' sees 1 <> 2 and exits, and its completion callback skips DoCompleted.
            m_Run += 1
            Dim run As Integer = m_Run
            cmdConvert.Text = "取消转换"
            EnableDisableUI(False)

            Dim profile As VCProResProfile = GetProfile()
            ' This value is empty when no output folder is specified, because unchecking the box
            ' clears it.
            Dim outputFolder As String = My.Settings.LastOutputFolder

            ' Tasks are copied out on the UI thread so the worker never reads the ListView.
            Dim tasks As New List(Of ConvertTask)()

            For Each item As ListViewItem In lstItems.Items
                tasks.Add(DirectCast(item.Tag, ConvertTask))
            Next

            Threading.ThreadPool.QueueUserWorkItem(Sub(data)
                                                       For Each task As ConvertTask In tasks
                                                           If Not task.IsInvalid Then
                                                               m_CurrentTask = task
                                                               task.Convert(profile, outputFolder)
                                                           End If

                                                           ' Cancel sets m_Converting to False through
                                                           ' DoCompleted. The check runs only after Convert
                                                           ' returns, so the loop stops after the current task,
                                                           ' also when a new run has begun meanwhile.
                                                           If Not m_Converting OrElse run <> m_Run Then
                                                               Exit For
                                                           End If
                                                       Next

                                                       ' Marshals completion to the UI thread. Only the
                                                       ' newest run resets the UI, so an older worker
                                                       ' cannot undo a newer run's state.
                                                       BeginInvoke(Sub()
                                                                       If run = m_Run Then DoCompleted()
                                                                   End Sub)
                                                   End Sub)
        End If
    End Sub

    Private Sub DoCompleted()
        m_Converting = False
        cmdConvert.Text = "开始转换"
        EnableDisableUI(True)
    End Sub

    ''' <summary>
    ''' Raised on the thread that reports progress, so the ListView update is posted to the UI
    ''' thread.
    ''' </summary>
    Private Sub m_CurrentTask_ProgressChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CurrentTask.ProgressChanged
        BeginInvoke(Sub()
                        UpdateProgress(DirectCast(sender, ConvertTask))
                    End Sub)
    End Sub

    Private Sub UpdateProgress(ByVal t As ConvertTask)
        For Each item As ListViewItem In lstItems.Items
            ' Matches by reference, because the Tag holds the same ConvertTask object that raised
            ' the event.
            If Object.ReferenceEquals(item.Tag, t) Then
                item.SubItems(3).Text = t.Progress
            End If
        Next
    End Sub


    Private Sub cboProfile_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboProfile.SelectedIndexChanged
        ' Stores the enum as an integer. FillProfile casts it back at load.
        My.Settings.LastQuality = CInt(GetProfile())
        My.Settings.Save()
    End Sub

    Private Sub chkSpecifyOutputFolder_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSpecifyOutputFolder.CheckedChanged
        If chkSpecifyOutputFolder.Checked Then
            ' Checking the box with no folder yet opens the browse dialog straight away.
            If String.IsNullOrEmpty(txtOutputFolder.Text) Then cmdBrowseOutputFolder_Click(cmdBrowseOutputFolder, EventArgs.Empty)
        Else
            ' Unchecking clears the stored folder, so the next run passes an empty output folder.
            My.Settings.LastOutputFolder = ""
            txtOutputFolder.Text = ""
        End If

        UpdateOutputFolderUI()
    End Sub

    Private Sub UpdateOutputFolderUI()
        If chkSpecifyOutputFolder.Checked Then
            cmdBrowseOutputFolder.Visible = True
            txtOutputFolder.Visible = True
        Else
            cmdBrowseOutputFolder.Visible = False
            txtOutputFolder.Visible = False
        End If
    End Sub

    Private Sub cmdBrowseOutputFolder_Click(sender As System.Object, e As System.EventArgs) Handles cmdBrowseOutputFolder.Click
        Try
            Using dlg As New FolderBrowserDialog()
                dlg.SelectedPath = txtOutputFolder.Text
                dlg.ShowNewFolderButton = True

                ' The text and setting change only when the dialog returns OK, and a cancelled
                ' dialog keeps the previous folder.
                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    txtOutputFolder.Text = dlg.SelectedPath
                    My.Settings.LastOutputFolder = dlg.SelectedPath
                End If
            End Using
        Catch ex As Exception
            ShowError(ex, "BrowseOutputFolder")
        End Try
    End Sub
End Class
