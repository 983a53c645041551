' Lets the user pick a texture image by path. On first load it builds a process-wide image list
' from every file in each subfolder of a "textures" folder beside the application, and each
' subfolder becomes a category. Choosing a category fills the texture view with that folder's
' images, and choosing a texture writes its full path into the source box, which browsing can also
' set. OK and Apply both raise Applied, but only OK sets a dialog result.
Imports GraphicsEngine
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports D2DEngine
Imports GraphicsUI
Public Class frmBitmap

    ''' <summary>
    ''' Shared cache of 48x48 thumbnails keyed by full file path; it stays Nothing until the first
    ''' form loads.
    ''' </summary>
    Private Shared m_TextureList As ImageList
    ''' <summary>
    ''' Category folder paths, kept in discovery order so list index matches category position.
    ''' </summary>
    Private Shared m_TabList As List(Of String) = New List(Of String)
    Private Shared m_BasePath As String
    Public Event Applied(sender As Object, e As EventArgs)

    Private Sub lstTextures_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstTextures.SelectedIndexChanged

        If lstTextures.SelectedItems.Count > 0 Then

            Dim tItem As ListViewItem = lstTextures.SelectedItems(0)

            If tItem IsNot Nothing Then

                ' The size-mode and wrap combos are filled only while no source is set, so picking
                ' another texture later leaves the user's choices as they are.
                If String.IsNullOrEmpty(txtSource.Text) Then

                    UIHelper.FillComboFromEnum(cboSizeMode, GraphicsSizeMode.Clipped, GraphicsSizeMode.Clipped)
                    UIHelper.FillComboFromEnum(cboWrapX, GraphicsWrap.Repeat_Mirror, GraphicsWrap.Repeat_Mirror)
                    UIHelper.FillComboFromEnum(cboWrapY, GraphicsWrap.Repeat_Mirror, GraphicsWrap.Repeat_Mirror)

                End If

                txtSource.Text = tItem.Tag

            End If

        End If

    End Sub

    Private Sub frmBitmap_Load(sender As Object, e As EventArgs) Handles Me.Load

        ThemeManager.SetupForm(Me)

        m_BasePath = Path.Combine(My.Application.Info.DirectoryPath, "textures")

        ' The folders are scanned once per process, and later forms reuse both shared lists, so
        ' folders added afterwards don't appear.
        If m_TextureList Is Nothing Then

            m_TextureList = New ImageList
            m_TextureList.ImageSize = New Size(48, 48)
            m_TextureList.ColorDepth = ColorDepth.Depth24Bit

            For Each tPath As String In Directory.GetDirectories(m_BasePath)

                AddToList(tPath)

                m_TabList.Add(tPath)

            Next

        End If

        lstTextures.LargeImageList = m_TextureList

        FillTabs()

    End Sub

    Private Sub FillTabs()

        lstCategories.Items.Clear()

        For Each tPath As String In m_TabList

            lstCategories.Items.Add(Path.GetFileName(tPath))

            ' The trailing separator stops a folder such as "wood" matching a path under
            ' "woodgrain".
            If txtSource.Text.StartsWith(tPath & Path.DirectorySeparatorChar) Then
                lstCategories.SelectedIndex = lstCategories.Items.Count - 1
            End If

        Next

        ' If no folder holds the current source, the first category is shown.
        If lstCategories.Items.Count > 0 AndAlso lstCategories.SelectedIndex = -1 Then
            lstCategories.SelectedIndex = 0
        End If

    End Sub

    Private Sub AddToList(szDir As String)

        For Each tPath As String In Directory.GetFiles(szDir)

            ' A copy goes into the list, so the file is let go.
            Using img As Image = Image.FromFile(tPath)
                m_TextureList.Images.Add(tPath, New Bitmap(img))
            End Using

        Next

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        RaiseEvent Applied(Me, EventArgs.Empty)

        ' Setting DialogResult closes a modal form, whereas Apply leaves the form open.
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click

        Dim tSel As String = UIGraphicsHelper.BrowseBitmap(txtSource.Text)

        If Not String.IsNullOrEmpty(tSel) Then

            txtSource.Text = tSel

        End If

    End Sub

    Private Sub lstCategories_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstCategories.SelectedIndexChanged

        Dim szCategory As String = lstCategories.SelectedItem

        Dim szDir As String = Path.Combine(m_BasePath, szCategory)

        lstTextures.BeginUpdate()

        lstTextures.Items.Clear()

        For Each tKey As String In m_TextureList.Images.Keys

            ' Keys are full file paths, so this prefix match picks the images in the selected
            ' folder.
            If tKey.StartsWith(szDir & Path.DirectorySeparatorChar) Then

                Dim tItem As ListViewItem = lstTextures.Items.Add(Path.GetFileNameWithoutExtension(tKey))

                tItem.Tag = tKey
                tItem.ImageKey = tKey

                ' The comparison is exact and case-sensitive, so the current texture is reselected
                ' only if its path matches the key character for character.
                If txtSource.Text = tKey Then

                    lstTextures.SelectedIndices.Add(tItem.Index)

                End If

            End If

        Next

        lstTextures.EndUpdate()

    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        RaiseEvent Applied(Me, EventArgs.Empty)
    End Sub

End Class
