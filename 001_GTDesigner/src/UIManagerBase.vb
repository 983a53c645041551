' Provides a base for ribbon-panel managers that edit the currently selected graphics objects.
' SetObjects stores the selection and calls the overridable UpdateUI, and derived classes apply
' edits through the overridable SetColor. The shared color controls (palette, recent-colors row,
' alpha bar and a dialog button) are built by CreateColorPicker, which must run before any color
' handler or SetColorUI is used. An update counter mutes the control event handlers while code
' writes values into the controls. The undo helpers find the undo log by walking from the first
' selected object up to its root composition, and record either named properties or a whole-object
' snapshot.
Imports GraphicsEngine, D2DEngine, C1.Win.C1Ribbon, System.ComponentModel, GraphicsUI

Public Class UIManagerBase
    Implements IDisposable
    ''' <summary>
    ''' Nesting depth of BeginUpdate/EndUpdate; handlers ignore control events while it is above
    ''' zero.
    ''' </summary>
    Private m_UpdatingCount As Integer = 0
    ''' <summary>
    ''' Starts as an empty array, and SetObjects replaces Nothing with an empty array, so the Length
    ''' checks in AddUndo and BeginUndo do not meet Nothing through these paths.
    ''' </summary>
    Protected m_Objects() As GraphicsObject = {}

    ''' <summary>
    ''' Scale of the alpha track bar: a track value of 40 maps to an alpha of 0.4.
    ''' </summary>
    Protected Const ALPHA_MAX As Integer = 100

    Protected Const NONE_VALUE As String = "None"

    Protected Const LINEHEIGHT_MAX As Integer = 200

    Protected WithEvents m_ColorPicker As RibbonColorPickerItem
    Protected WithEvents m_ColorPickerAlpha As UITrackTextBar
    Protected WithEvents m_ColorPickerMore As RibbonButton
    Protected WithEvents m_ColorPickerRecent As RibbonColorPickerItem

    ''' <summary>
    ''' Wraps the track bar control so it can sit in a ribbon item collection; m_ColorPickerAlpha is
    ''' the hosted control itself.
    ''' </summary>
    Protected m_ColorPickerAlphaHost As UITrackBarControlHost

    Protected m_Groups() As RibbonGroup

    ''' <summary>
    ''' Declared WithEvents so ColorApplied can be handled while the modal dialog is still open.
    ''' </summary>
    Private WithEvents m_ColorDialog As frmColorDialog

    Protected Sub SetGroups(ByVal enabled As Boolean)
        ' Derived classes may leave the groups unset, and then this does nothing.
        If Not m_Groups Is Nothing Then
            For Each g As RibbonGroup In m_Groups
                g.Enabled = enabled
            Next
        End If
    End Sub

    Public Overridable Sub SetupContextMenu(ByVal ctx As System.Windows.Forms.ContextMenuStrip)

    End Sub

    Public Overridable Sub SetObjects(ByVal o() As GraphicsObject)
        If o Is Nothing Then
            ' ReDim with -1 gives a zero-length array, so "nothing selected" is an empty array,
            ' not Nothing.
            ReDim m_Objects(-1)
        Else
            m_Objects = o
        End If
        ' Runs on every call, including when the same array is passed again.
        UpdateUI()
    End Sub

    ''' <summary>
    ''' Reorders the selection by ascending ZIndex. List.Sort is not stable, so objects with equal
    ''' ZIndex may come out in any order.
    ''' </summary>
    Protected Sub SortObjects()
        Dim listObjects As New List(Of GraphicsObject)
        listObjects.AddRange(m_Objects)
        listObjects.Sort(New ZIndexComparer)
        m_Objects = listObjects.ToArray()
    End Sub

    Private Class ZIndexComparer
        Implements System.Collections.Generic.IComparer(Of GraphicsObject)
        ''' <summary>
        ''' Returns -1, 0 or 1 from ZIndex alone; for example, ZIndex 3 against 5 gives -1, so the
        ''' lower object sorts first.
        ''' </summary>
        Public Function Compare(x As GraphicsObject, y As GraphicsObject) As Integer Implements System.Collections.Generic.IComparer(Of GraphicsObject).Compare
            If x.ZIndex > y.ZIndex Then
                Return 1
            ElseIf x.ZIndex < y.ZIndex Then
                Return -1
            End If
            Return 0
        End Function
    End Class

    Public Sub CreateColorPicker(ByVal dst As RibbonItemCollection)
        m_ColorPicker = New RibbonColorPickerItem
        m_ColorPicker.ColorsPerRow = 12
        ' The palette is cloned so that adding black and white below does not change the shared
        ' Office 2010 palette.
        m_ColorPicker.Palette = C1.Win.C1Ribbon.RibbonColorPalette.GetColorPalette(C1.Win.C1Ribbon.OfficeColorPalette.Office2010).Clone("GT")
        m_ColorPicker.ExpandColors = True
        m_ColorPicker.LargeButtons = False
        m_ColorPicker.Palette.Add(Color.Black)
        m_ColorPicker.Palette.Add(Color.White)
        dst.Add(m_ColorPicker)

        m_ColorPickerRecent = New RibbonColorPickerItem
        m_ColorPickerRecent.ColorsPerRow = 12
        m_ColorPickerRecent.ExpandColors = False
        m_ColorPickerRecent.LargeButtons = False
        m_ColorPickerRecent.Palette = C1.Win.C1Ribbon.RibbonColorPalette.GetColorPalette(C1.Win.C1Ribbon.OfficeColorPalette.Office2010).Clone("GTRecent")
        ' Needs m_ColorPickerRecent and its palette, which are assigned just above.
        UpdateRecentColors()
        dst.Add(m_ColorPickerRecent)

        m_ColorPickerAlphaHost = New UITrackBarControlHost
        m_ColorPickerAlpha = m_ColorPickerAlphaHost.Control
        m_ColorPickerAlpha.Maximum = ALPHA_MAX
        dst.Add(m_ColorPickerAlphaHost)

        m_ColorPickerMore = New RibbonButton
        m_ColorPickerMore.Text = "更多颜色..."
        dst.Add(m_ColorPickerMore)
    End Sub

    ''' <summary>
    ''' Handles both alpha track changes and palette picks. Only a palette pick passes the color and
    ''' the stored recent list to UIColorHelper with the RecentColors setting, and asks SetColor for
    ''' undo; alpha drags get their undo entry from BeginChange instead.
    ''' </summary>
    Private Sub m_ColorPickerAlpha_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_ColorPickerAlpha.ValueChanged, m_ColorPicker.SelectedColorChanged
        ' Skipped while SetColorUI is writing into the controls, so programmatic updates do not
        ' loop back into SetColor.
        If Not Me.Updating Then
            Dim c As GraphicsEngine.ColorF = GetColorUI()
            If m_ColorPicker Is sender Then
                ' Last selected color
                UIColorHelper.RecentColorsToString(GDIHelper.ToColor(c), UIColorHelper.RecentColorsFromString(My.Settings.RecentColors), My.Settings.RecentColors)
            End If
            SetColor(c, m_ColorPicker Is sender)
        End If
    End Sub

    Private Sub m_ColorPickerAlpha_BeginChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_ColorPickerAlpha.BeginChange
        ' Records the undo entry once, when the drag starts, instead of on each ValueChanged tick.
        AddUndo("颜色透明度")
    End Sub

    Private Sub m_ColorPickerRecent_SelectedColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ColorPickerRecent.SelectedColorChanged
        If Not Me.Updating Then
            ' SetColorUI also writes the main picker and the alpha bar, so the following
            ' GetColorUI reads the color that was just picked.
            SetColorUI(GDIHelper.FromColor(m_ColorPickerRecent.Color))
            Me.SetColor(GetColorUI(), True)
        End If
    End Sub

    Private Sub m_ColorPickerMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_ColorPickerMore.Click
        ' m_ColorDialog points at this instance only while it is open, so its ColorApplied events
        ' reach m_ColorDialog_ColorApplied.
        Using dlg As New frmColorDialog
            m_ColorDialog = dlg
            dlg.RecentColors = UIColorHelper.RecentColorsFromString(My.Settings.RecentColors)
            dlg.SelectedColor = GDIHelper.ToColor(GetColorUI())
            dlg.ShowDialog()
            ' The recent-colors setting is updated and saved only if the dialog reports that a
            ' color was applied.
            If dlg.HasApplied Then
                UIColorHelper.RecentColorsToString(dlg.SelectedColor, dlg.RecentColors, My.Settings.RecentColors)
                My.Settings.Save()
            End If
        End Using
    End Sub

    Protected Sub UpdateRecentColors()
        ' Rebuilds the recent row from the RecentColors setting each time, keeping at most 12
        ' colors, which fills one row of 12.
        Dim p As RibbonColorPalette = m_ColorPickerRecent.Palette
        p.Clear()
        Dim colors() As Color = UIColorHelper.RecentColorsFromString(My.Settings.RecentColors)
        If Not colors Is Nothing Then
            Dim count As Integer = colors.Length
            If count > 12 Then
                count = 12
            End If
            For i As Integer = 0 To count - 1
                p.Add(colors(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Derived classes apply the color to their objects here; undo tells them whether to record an
    ''' undo entry first.
    ''' </summary>
    Protected Overridable Sub SetColor(ByVal c As GraphicsEngine.ColorF, ByVal undo As Boolean)

    End Sub

    Protected Function GetColorUI() As GraphicsEngine.ColorF
        Dim c As ColorF = GDIHelper.FromColor(m_ColorPicker.Color)
        ' The picker holds an opaque color, so the alpha comes from the track bar: a value of 75
        ' gives A = 0.75.
        c.A = m_ColorPickerAlpha.Value / ALPHA_MAX
        Return c
    End Function

    Protected Sub SetColorUI(ByVal c As GraphicsEngine.ColorF)
        ' Wraps the control writes so the SelectedColorChanged and ValueChanged handlers ignore
        ' them.
        BeginUpdate()
        ' For example, an alpha of 0.25 sets the track bar to 25. The alpha is then forced to 1 so
        ' that both pickers show the opaque color.
        m_ColorPickerAlpha.Value = c.A * ALPHA_MAX
        c.A = 1.0F
        m_ColorPicker.Color = GDIHelper.ToColor(c)
        m_ColorPickerRecent.Color = GDIHelper.ToColor(c)
        EndUpdate()
    End Sub

    Private Sub m_ColorDialog_ColorApplied(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ColorDialog.ColorApplied
        ' Each time the dialog applies a color, it is pushed into the controls and then to the
        ' objects with undo recorded.
        SetColorUI(GDIHelper.FromColor(m_ColorDialog.SelectedColor))
        Me.SetColor(GetColorUI(), True)
    End Sub

    Protected Overridable Sub UpdateUI()

    End Sub

    Protected Function GetFirstObject() As GraphicsObject
        If Not m_Objects Is Nothing AndAlso m_Objects.Length > 0 Then
            Return m_Objects(0)
        End If
        Return Nothing
    End Function

    Protected Function GetAllObjects() As GraphicsObject()
        ' Returns Nothing, not an empty array, when nothing is selected.
        If Not m_Objects Is Nothing AndAlso m_Objects.Length > 0 Then
            Return m_Objects
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows first object → owning composition → root composition → its Undo. It returns Nothing
    ''' if any link is missing, for example when the selection is empty.
    ''' </summary>
    Public Overridable Function GetEditorUndo() As GraphicsEngine.GraphicsEditorUndo
        Dim o As GraphicsObject = GetFirstObject()
        If Not o Is Nothing Then
            Dim c As GraphicsCompositionBase = o.OwnerComposition
            If Not c Is Nothing Then
                Dim root As GraphicsComposition = c.GetRootComposition()
                If Not root Is Nothing Then
                    Return root.Undo
                End If
            End If
        End If
        Return Nothing
    End Function

    Public Function CreateUndo(ByVal szDescription As String) As GraphicsEngine.GraphicsEditorUndoMonitor
        ' The two factories differ only in the final Boolean passed to the monitor: False here,
        ' True in CreateUndoXML.
        Return New GraphicsEngine.GraphicsEditorUndoMonitor(GetEditorUndo, szDescription, GetFirstObject(), False)
    End Function

    Public Function CreateUndoXML(ByVal szDescription As String) As GraphicsEngine.GraphicsEditorUndoMonitor
        Return New GraphicsEngine.GraphicsEditorUndoMonitor(GetEditorUndo, szDescription, GetFirstObject(), True)
    End Function

    ''' <summary>
    ''' Opens one undo step, adds each listed property that the object actually has (GetProperty is
    ''' not Nothing), for every selected object or only the first when firstOnly is set, and commits
    ''' with True.
    ''' </summary>
    Public Sub AddUndo(ByVal szDescription As String, ByVal propertyNames() As String, ByVal firstOnly As Boolean)
        If m_Objects.Length > 0 Then
            Dim undo As GraphicsEditorUndo = GetEditorUndo()
            If Not undo Is Nothing Then
                undo.Begin(szDescription)
                For Each o As GraphicsObject In m_Objects
                    For Each propName As String In propertyNames
                        If Not o.GetProperty(propName) Is Nothing Then
                            undo.Add(o, propName)
                        End If
                    Next
                    If firstOnly Then Exit For
                Next
                undo.Commit(True)
            End If
        End If
    End Sub

    Public Sub AddUndo(ByVal szDescription As String, ByVal o As GraphicsObject, ByVal prop As String)
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If Not undo Is Nothing Then
            undo.Begin(szDescription)
            undo.Add(o, prop)
            undo.Commit(True)
        End If
    End Sub

    Public Sub BeginUndo(ByVal szDescription As String, ByVal propertyName As String, ByVal firstOnly As Boolean)
        BeginUndo(szDescription, New String() {propertyName}, firstOnly)
    End Sub

    ''' <summary>
    ''' Same recording as AddUndo, but leaves the step open; the caller must change the values and
    ''' then call CommitUndo, which commits with False.
    ''' </summary>
    Public Sub BeginUndo(ByVal szDescription As String, ByVal propertyNames() As String, ByVal firstOnly As Boolean)
        If m_Objects.Length > 0 Then
            Dim undo As GraphicsEditorUndo = GetEditorUndo()
            If Not undo Is Nothing Then
                undo.Begin(szDescription)
                For Each o As GraphicsObject In m_Objects
                    For Each propName As String In propertyNames
                        If Not o.GetProperty(propName) Is Nothing Then
                            undo.Add(o, propName)
                        End If
                    Next
                    If firstOnly Then Exit For
                Next
            End If
        End If
    End Sub

    Public Sub BeginUndo(ByVal szDescription As String, ByVal o As GraphicsObject, ByVal prop As String)
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If Not undo Is Nothing Then
            undo.Begin(szDescription)
            undo.Add(o, prop)
        End If
    End Sub

    Public Sub CommitUndo()
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If Not undo Is Nothing Then
            undo.Commit(False)
        End If
    End Sub

    Public Sub AddUndo(ByVal szDescription As String, ByVal propertyName As String, ByVal firstOnly As Boolean)
        AddUndo(szDescription, New String() {propertyName}, firstOnly)
    End Sub

    Public Sub AddUndo(ByVal szDescription As String)
        ' Does nothing when the selection is empty, because the overload below checks for Nothing.
        AddUndo(szDescription, GetFirstObject())
    End Sub

    Public Sub AddUndo(ByVal szDescription As String, ByVal o As GraphicsObject)
        Dim undo As GraphicsEditorUndo = GetEditorUndo()
        If Not undo Is Nothing AndAlso Not o Is Nothing Then
            undo.Begin(szDescription)
            ' Records the object as a whole Properties change rather than named properties.
            undo.Add(o, GraphicsEditorChangeType.Properties)
            undo.Commit(False)
        End If
    End Sub

    Protected Sub BeginUpdate()
        m_UpdatingCount += 1
    End Sub

    Protected Sub EndUpdate()
        m_UpdatingCount -= 1
    End Sub

    ''' <summary>
    ''' Stays True until every BeginUpdate is matched: after two BeginUpdate calls and one
    ''' EndUpdate, it is still True.
    ''' </summary>
    Protected ReadOnly Property Updating() As Boolean
        Get
            Return m_UpdatingCount > 0
        End Get
    End Property

    Protected Sub ClearObjectMenu(ByVal mnu As RibbonMenu, ByVal itemClick As EventHandler)
        ' Walks backwards so removing an item does not shift the indexes still to be visited. Each
        ' item is cast to RibbonButton, so the menu is expected to hold only buttons.
        For i As Integer = mnu.Items.Count - 1 To 0 Step -1
            Dim btn As RibbonButton = mnu.Items(i)
            RemoveHandler btn.Click, itemClick
            mnu.Items.Remove(btn)
            btn.Dispose()
        Next
        ' After clearing, the menu always holds this single entry, wired to the same click
        ' handler.
        AddHandler CType(mnu.Items.Add("无"), RibbonButton).Click, itemClick
    End Sub

    ''' <summary>
    ''' Lists, by Name, every other object in the first selected object's composition, excluding
    ''' that object itself. All entries share one handler, which must tell them apart through the
    ''' clicked button.
    ''' </summary>
    Protected Sub FillObjectMenu(ByVal mnu As RibbonMenu, ByVal itemClick As EventHandler)
        ClearObjectMenu(mnu, itemClick)
        Dim first As GraphicsObject = GetFirstObject()
        If Not first Is Nothing Then
            Dim comp As GraphicsCompositionRenderBase = first.OwnerComposition
            If Not comp Is Nothing Then
                For Each o As GraphicsObject In comp.Objects
                    If Not Object.ReferenceEquals(o, first) Then
                        AddHandler CType(mnu.Items.Add(o.Name), RibbonButton).Click, itemClick
                    End If
                Next
            End If
        End If
    End Sub

    Protected Overridable Sub DisposeInternal()

    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' DisposeInternal runs only on the first call. The disposing flag is not consulted, so
        ' derived cleanup runs the same way either way.
        If Not Me.disposedValue Then
            DisposeInternal()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class

#Region "Common eventsargs"
''' <summary>
''' Event data for object operations. Each constructor fills either TheObject or SrcObjects;
''' DestObject and NewName are left for the sender to set.
''' </summary>
Public Class UIObjectEventArgs
    Inherits System.EventArgs
    Public TheObject As GraphicsObject
    Public SrcObjects() As GraphicsObject
    Public DestObject As GraphicsObject
    Public NewName As String
    Public Sub New(ByVal obj As GraphicsObject)
        TheObject = obj
    End Sub
    Public Sub New(ByVal objs() As GraphicsObject)
        SrcObjects = objs
    End Sub
End Class

#End Region
