' Stand-in for the ribbon library (C1.Win.C1Ribbon): the items (buttons, toggles, check boxes, combo
' boxes, menus, split buttons, galleries, colour picker, labels, separators, list items, track bar and
' the control host), each showing itself with plain WinForms controls.
Namespace C1.Win.C1Ribbon

    Public Class RibbonButton
        Inherits RibbonItem

        ''' <summary>
        ''' In a drop-down this stub turns a button into a WinForms ToolStripMenuItem, whereas the
        ''' library draws its menus itself.
        ''' </summary>
        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Dim mi As New ToolStripMenuItem(Text, MenuImage)
            AddHandler mi.Click, Sub(s, e) PerformClick()
            Return mi
        End Function
    End Class

    ''' <summary>A button that stays pressed. Within a toggle group, pressing one releases the others.</summary>
    Public Class RibbonToggleButton
        Inherits RibbonItem

        Private m_Pressed As Boolean

        Public Event PressedChanged As EventHandler

        Public Property ToggleGroupName As String = ""

        Public Property Pressed As Boolean
            Get
                Return m_Pressed
            End Get
            Set(value As Boolean)
                If value = m_Pressed Then Return
                m_Pressed = value
                If value AndAlso ToggleGroupName <> "" AndAlso m_Siblings IsNot Nothing Then
                    For Each t As RibbonToggleButton In m_Siblings.OfType(Of RibbonToggleButton)().ToList()
                        If t IsNot Me AndAlso t.ToggleGroupName = ToggleGroupName Then t.Pressed = False
                    Next
                End If
                Refresh()
                RaiseEvent PressedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Sub OnViewClick()
            Pressed = ToggleGroupName <> "" OrElse Not m_Pressed
            PerformClick()
        End Sub

        Friend Overrides Sub UpdateView(v As Control)
            MyBase.UpdateView(v)
            v.BackColor = If(m_Pressed, Highlight, Color.Transparent)
        End Sub

        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Dim mi As New ToolStripMenuItem(Text, MenuImage)
            mi.Checked = m_Pressed
            AddHandler mi.Click, Sub(s, e) OnViewClick()
            Return mi
        End Function
    End Class

    Public Class RibbonCheckBox
        Inherits RibbonItem

        Private m_Checked As Boolean

        Public Event CheckedChanged As EventHandler

        Public Property Checked As Boolean
            Get
                Return m_Checked
            End Get
            Set(value As Boolean)
                If value = m_Checked Then Return
                m_Checked = value
                Refresh()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Sub OnViewClick()
            Checked = Not m_Checked
            PerformClick()
        End Sub

        Friend Overrides Function CreateView() As Control
            Dim c As New CheckBox()
            c.AutoCheck = False
            AddHandler c.Click, Sub(s, e) OnViewClick()
            Return c
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            Dim c As CheckBox = DirectCast(v, CheckBox)
            c.Text = Text
            c.Checked = m_Checked
            c.Size = New Size(TextRenderer.MeasureText(Text, c.Font).Width + 24, 20)
        End Sub

        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Dim mi As New ToolStripMenuItem(Text)
            mi.Checked = m_Checked
            AddHandler mi.Click, Sub(s, e) OnViewClick()
            Return mi
        End Function
    End Class

    Public Class RibbonLabel
        Inherits RibbonItem

        Public Property Description As String = ""

        Friend Overrides Function CreateView() As Control
            Dim l As New Label()
            l.AutoSize = False
            l.TextAlign = ContentAlignment.MiddleRight
            l.ImageAlign = ContentAlignment.MiddleLeft
            Return l
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            Dim l As Label = DirectCast(v, Label)
            l.Text = Text
            l.Image = Fit(SmallImage, 16)
            Dim iw As Integer = If(l.Image Is Nothing, 0, l.Image.Width + 4)
            l.Size = New Size(TextRenderer.MeasureText(Text, l.Font).Width + iw + 6, 20)
        End Sub

        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Return New ToolStripLabel(Text, MenuImage)
        End Function
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem

        Friend Overrides Function CreateView() As Control
            Return New SeparatorLine()
        End Function

        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Return New ToolStripSeparator()
        End Function
    End Class

    ''' <summary>An entry of a list (the application menu's right pane): it shows the texts of its items and raises Click.</summary>
    Public Class RibbonListItem
        Inherits RibbonItem

        Public Sub New()
            Items = New RibbonItemCollection(Me, Nothing, AddressOf Refresh)
        End Sub

        Public ReadOnly Property Items As RibbonItemCollection

        Private ReadOnly Property Caption As String
            Get
                Return String.Join(" ", Items.Select(Function(i) i.Text))
            End Get
        End Property

        Friend Overrides Sub UpdateView(v As Control)
            ShowOn(DirectCast(v, ButtonBase), Caption)
        End Sub

        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Dim mi As New ToolStripMenuItem(Caption, Items.Select(Function(i) i.SmallImage).FirstOrDefault(Function(i) i IsNot Nothing))
            mi.ToolTipText = String.Join(vbLf, Items.Select(Function(i) i.ToolTip).Where(Function(t) t <> ""))
            AddHandler mi.Click, Sub(s, e) PerformClick()
            Return mi
        End Function
    End Class

    ''' <summary>A track bar; ValueChanged is raised whenever Value changes, by code or by the user.</summary>
    Public Class RibbonTrackBar
        Inherits RibbonItem

        Private m_Min As Integer = 0
        Private m_Max As Integer = 100
        Private m_Value As Integer = 0

        Public Event ValueChanged As EventHandler

        Public Property StepFrequency As Integer = 1
        Public Property TickFrequency As Integer = 1

        Public Property Minimum As Integer
            Get
                Return m_Min
            End Get
            Set(value As Integer)
                m_Min = value
                m_Max = Math.Max(m_Max, value)
                m_Value = Math.Max(m_Value, value)
                Refresh()
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return m_Max
            End Get
            Set(value As Integer)
                m_Max = value
                m_Min = Math.Min(m_Min, value)
                m_Value = Math.Min(m_Value, value)
                Refresh()
            End Set
        End Property

        Public Property Value As Integer
            Get
                Return m_Value
            End Get
            Set(value As Integer)
                value = Math.Max(m_Min, Math.Min(m_Max, value))
                If value = m_Value Then Return
                m_Value = value
                Refresh()
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Function CreateView() As Control
            Dim t As New TrackBar()
            t.AutoSize = False
            t.TickStyle = TickStyle.None
            t.Size = New Size(100, 20)
            AddHandler t.ValueChanged, Sub(s, e)
                                           If Not m_Syncing Then Value = t.Value
                                       End Sub
            Return t
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            Dim t As TrackBar = DirectCast(v, TrackBar)
            t.SetRange(m_Min, m_Max)
            t.Value = m_Value
            t.SmallChange = Math.Max(1, StepFrequency)
            t.TickFrequency = Math.Max(1, TickFrequency)
        End Sub
    End Class

    ''' <summary>
    ''' A labelled combo box. Its items are buttons. Setting Text selects the item with that text;
    ''' SelectedIndexChanged is raised whenever the selection changes, TextChanged whenever the text
    ''' changes (also on each key typed), ChangeCommitted when the user picks an item or ends typing
    ''' (Enter or leaving the box).
    ''' </summary>
    Public Class RibbonComboBox
        Inherits RibbonItem

        Private m_Index As Integer = -1
        Private m_Style As RibbonComboBoxStyle
        Private m_Label As String = ""
        Private m_LabelWidth As Integer
        Private m_TextAreaWidth As Integer
        Private m_Typed As Boolean
        Private m_LastText As String = ""
        Private m_Lbl As Label
        Private m_Cbo As ComboBox

        Public Event SelectedIndexChanged As EventHandler
        Public Event ChangeCommitted As EventHandler
        Public Event TextChanged As EventHandler

        Public Sub New()
            Items = New RibbonItemCollection(Me, Nothing, AddressOf ItemsChanged)
        End Sub

        Public ReadOnly Property Items As RibbonItemCollection

        Public Property Label As String
            Get
                Return m_Label
            End Get
            Set(value As String)
                m_Label = If(value, "")
                Refresh()
            End Set
        End Property

        Public Property LabelWidth As Integer
            Get
                Return m_LabelWidth
            End Get
            Set(value As Integer)
                m_LabelWidth = value
                Refresh()
            End Set
        End Property

        Public Property TextAreaWidth As Integer
            Get
                Return m_TextAreaWidth
            End Get
            Set(value As Integer)
                m_TextAreaWidth = value
                Refresh()
            End Set
        End Property

        Public Property DropDownStyle As RibbonComboBoxStyle
            Get
                Return m_Style
            End Get
            Set(value As RibbonComboBoxStyle)
                m_Style = value
                Refresh()
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                SelectedIndex = FindText(m_Text)
                CheckText()
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return m_Index
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Items.Count Then value = -1
                If value >= 0 Then m_Text = Items(value).Text
                If value = m_Index Then
                    Refresh()
                    CheckText()
                    Return
                End If
                m_Index = value
                Refresh()
                CheckText()
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub CheckText()
            If m_Text = m_LastText Then Return
            m_LastText = m_Text
            RaiseEvent TextChanged(Me, EventArgs.Empty)
        End Sub

        Public Property SelectedItem As RibbonItem
            Get
                Return If(m_Index >= 0, Items(m_Index), Nothing)
            End Get
            Set(value As RibbonItem)
                SelectedIndex = Items.IndexOf(value)
            End Set
        End Property

        Private Function FindText(s As String) As Integer
            For i As Integer = 0 To Items.Count - 1
                If Items(i).Text = s Then Return i
            Next
            Return -1
        End Function

        Private Sub ItemsChanged()
            If m_Index >= Items.Count Then
                m_Index = -1
                Refresh()
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            Else
                Refresh()
            End If
        End Sub

        Friend Overrides Function CreateView() As Control
            Dim p As New Panel()
            m_Lbl = New Label()
            m_Lbl.TextAlign = ContentAlignment.MiddleLeft
            m_Cbo = New ComboBox()
            p.Controls.Add(m_Lbl)
            p.Controls.Add(m_Cbo)
            AddHandler m_Cbo.SelectedIndexChanged, AddressOf ViewIndexChanged
            AddHandler m_Cbo.SelectionChangeCommitted, AddressOf ViewCommitted
            AddHandler m_Cbo.TextChanged, AddressOf ViewTextChanged
            AddHandler m_Cbo.KeyDown, Sub(s, e)
                                          If e.KeyCode = Keys.Enter Then CommitTyped()
                                      End Sub
            AddHandler m_Cbo.Leave, Sub(s, e) CommitTyped()
            Return p
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            Dim lw As Integer = 0
            If m_Label <> "" Then lw = If(m_LabelWidth > 0, m_LabelWidth, TextRenderer.MeasureText(m_Label, m_Lbl.Font).Width + 4)
            m_Cbo.DropDownStyle = If(m_Style = RibbonComboBoxStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            m_Cbo.BeginUpdate()
            m_Cbo.Items.Clear()
            m_Cbo.Items.AddRange(Items.Select(Function(i) CObj(i.Text)).ToArray())
            m_Cbo.EndUpdate()
            m_Cbo.SelectedIndex = If(m_Index >= 0, m_Index, FindText(m_Text))
            If m_Cbo.DropDownStyle = ComboBoxStyle.DropDown Then m_Cbo.Text = m_Text
            m_Cbo.Location = New Point(lw, 0)
            m_Cbo.Width = If(m_TextAreaWidth > 0, m_TextAreaWidth + 20, 100)
            m_Lbl.Text = m_Label
            m_Lbl.Bounds = New Rectangle(0, 0, lw, m_Cbo.Height)
            m_Lbl.Visible = lw > 0
            v.Size = New Size(m_Cbo.Right, m_Cbo.Height)
        End Sub

        Private Sub ViewIndexChanged(sender As Object, e As EventArgs)
            If m_Syncing OrElse m_Cbo.SelectedIndex < 0 Then Return
            m_Typed = False
            SelectedIndex = m_Cbo.SelectedIndex
        End Sub

        Private Sub ViewCommitted(sender As Object, e As EventArgs)
            If m_Syncing Then Return
            ViewIndexChanged(sender, e)
            RaiseEvent ChangeCommitted(Me, EventArgs.Empty)
        End Sub

        Private Sub ViewTextChanged(sender As Object, e As EventArgs)
            If m_Syncing OrElse m_Cbo.DropDownStyle <> ComboBoxStyle.DropDown Then Return
            If m_Cbo.SelectedIndex >= 0 AndAlso CStr(m_Cbo.Items(m_Cbo.SelectedIndex)) = m_Cbo.Text Then Return
            m_Text = m_Cbo.Text
            m_Typed = True
            CheckText()
        End Sub

        Private Sub CommitTyped()
            If Not m_Typed Then Return
            m_Typed = False
            Text = m_Cbo.Text
            RaiseEvent ChangeCommitted(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' A button that drops down its items. DropDown is raised before the items are shown, so a
    ''' handler may rebuild them.
    ''' </summary>
    Public Class RibbonMenu
        Inherits RibbonItem

        Private m_Popup As ContextMenuStrip

        Public Event DropDown As EventHandler

        Public Sub New()
            Items = New RibbonItemCollection(Me, Nothing, Nothing)
        End Sub

        Public ReadOnly Property Items As RibbonItemCollection

        Friend Overrides Sub OnViewClick()
            OpenDropDown(m_View)
        End Sub

        Friend Sub OpenDropDown(anchor As Control)
            RaiseEvent DropDown(Me, EventArgs.Empty)
            ShowMenu(m_Popup, Items, anchor)
        End Sub

        Friend Overrides Sub UpdateView(v As Control)
            ShowOn(DirectCast(v, ButtonBase), (Text & " ▾").Trim())
        End Sub

        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Dim mi As New ToolStripMenuItem(Text, MenuImage)
            AddMenuItems(mi.DropDownItems, Items)
            AddHandler mi.DropDownOpening, Sub(s, e)
                                               RaiseEvent DropDown(Me, EventArgs.Empty)
                                               mi.DropDownItems.Clear()
                                               AddMenuItems(mi.DropDownItems, Items)
                                           End Sub
            Return mi
        End Function
    End Class

    ''' <summary>A button with an arrow beside it: the button raises Click, the arrow drops down the items.</summary>
    Public Class RibbonSplitButton
        Inherits RibbonMenu

        Private m_Main As Button
        Private m_Arrow As Button

        Friend Overrides Function CreateView() As Control
            Dim p As New Panel()
            m_Main = NewButton()
            m_Arrow = NewButton()
            m_Arrow.Text = "▾"
            p.Controls.Add(m_Main)
            p.Controls.Add(m_Arrow)
            AddHandler m_Main.Click, Sub(s, e) PerformClick()
            AddHandler m_Arrow.Click, Sub(s, e) OpenDropDown(p)
            Return p
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            ShowOn(m_Main, Text)
            m_Arrow.Bounds = New Rectangle(m_Main.Width, 0, 14, m_Main.Height)
            v.Size = New Size(m_Arrow.Right, m_Main.Height)
        End Sub
    End Class

    ''' <summary>
    ''' A gallery: a grid of items, shown in the group (Expanded) or behind a drop-down button; the
    ''' drop-down shows every item and then MenuItems. SelectedIndexChanged is raised whenever the
    ''' selection changes.
    ''' </summary>
    Public Class RibbonGallery
        Inherits RibbonItem

        Private m_Index As Integer = -1
        Private m_ItemSize As New Size(64, 48)
        Private m_VisibleItems As Integer = 4
        Private m_Expanded As Boolean = True
        Private m_Dirty As Boolean = True
        Private m_Popup As ContextMenuStrip
        Private m_PopupGrid As Panel

        Public Event SelectedIndexChanged As EventHandler
        Public Event DropDown As EventHandler

        Public Sub New()
            Items = New RibbonGalleryItemCollection(Me, AddressOf ItemsChanged)
            MenuItems = New RibbonItemCollection(Me, Nothing, Nothing)
        End Sub

        Public ReadOnly Property Items As RibbonGalleryItemCollection
        Public ReadOnly Property MenuItems As RibbonItemCollection

        Public Property ItemSize As Size
            Get
                Return m_ItemSize
            End Get
            Set(value As Size)
                m_ItemSize = value
                Rebuild()
            End Set
        End Property

        Public Property VisibleItems As Integer
            Get
                Return m_VisibleItems
            End Get
            Set(value As Integer)
                m_VisibleItems = value
                Rebuild()
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(value As Boolean)
                m_Expanded = value
                Rebuild()
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return m_Index
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Items.Count Then value = -1
                If value = m_Index Then Return
                m_Index = value
                Refresh()
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property SelectedItem As RibbonGalleryItem
            Get
                Return If(m_Index >= 0, Items(m_Index), Nothing)
            End Get
        End Property

        Friend Sub Rebuild()
            m_Dirty = True
            Refresh()
        End Sub

        Private Sub ItemsChanged()
            If m_Index >= Items.Count Then
                m_Index = -1
                Rebuild()
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            Else
                Rebuild()
            End If
        End Sub

        Friend Overrides Function CreateView() As Control
            m_Dirty = True
            Return New Panel()
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            If m_Dirty Then
                m_Dirty = False
                ' The old buttons are disposed after the event that may be running on one of them.
                Dim old As List(Of Control) = v.Controls.Cast(Of Control)().ToList()
                v.Controls.Clear()
                If v.IsHandleCreated Then
                    v.BeginInvoke(Sub() old.ForEach(Sub(c) c.Dispose()))
                Else
                    old.ForEach(Sub(c) c.Dispose())
                End If
                If m_Expanded Then
                    Dim rows As Integer = Math.Max(1, GroupHeight \ (m_ItemSize.Height + 2))
                    Dim cols As Integer = Math.Max(1, CInt(Math.Ceiling(m_VisibleItems / rows)))
                    Dim grid As Panel = MakeGrid(rows * cols, cols)
                    Dim arrow As Button = NewButton()
                    arrow.Text = "▾"
                    arrow.Bounds = New Rectangle(grid.Width + 1, 0, 16, Math.Max(grid.Height, 22))
                    AddHandler arrow.Click, Sub(s, e) OpenDropDown(v)
                    v.Controls.Add(grid)
                    v.Controls.Add(arrow)
                    v.Size = New Size(arrow.Right, arrow.Height)
                Else
                    Dim b As Button = NewButton()
                    ShowOn(b, (Text & " ▾").Trim())
                    AddHandler b.Click, Sub(s, e) OpenDropDown(v)
                    v.Controls.Add(b)
                    v.Size = b.Size
                End If
            End If
            For Each b As Control In v.Controls.OfType(Of Panel)().SelectMany(Function(g) g.Controls.Cast(Of Control)())
                b.BackColor = If(b.Tag Is SelectedItem AndAlso b.Tag IsNot Nothing, Highlight, Color.Transparent)
            Next
        End Sub

        Friend Overrides Sub Refresh()
            If Not m_Expanded Then m_Dirty = True
            MyBase.Refresh()
        End Sub

        ''' <summary>A panel with a button per item (at most count), cols to a row.</summary>
        Private Function MakeGrid(count As Integer, cols As Integer) As Panel
            Dim p As New Panel()
            Dim n As Integer = Math.Min(count, Items.Count)
            Dim w As Integer = m_ItemSize.Width + 2, h As Integer = m_ItemSize.Height + 2
            For i As Integer = 0 To n - 1
                Dim gi As RibbonGalleryItem = Items(i)
                Dim b As Button = NewButton()
                b.Padding = Padding.Empty
                b.Bounds = New Rectangle((i Mod cols) * w, (i \ cols) * h, m_ItemSize.Width, m_ItemSize.Height)
                Dim img As Image = Fit(If(gi.LargeImage, gi.SmallImage), Math.Min(m_ItemSize.Width, m_ItemSize.Height) - 4)
                b.Image = img
                b.Text = If(img Is Nothing OrElse m_ItemSize.Height >= 48, gi.Text, "")
                b.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
                b.Tag = gi
                b.BackColor = If(i = m_Index, Highlight, Color.Transparent)
                Tips.SetToolTip(b, gi.Text)
                AddHandler b.Click, AddressOf GridClick
                p.Controls.Add(b)
            Next
            p.Size = New Size(Math.Max(1, Math.Min(n, cols) * w), Math.Max(1, CInt(Math.Ceiling(n / cols)) * h))
            Return p
        End Function

        Private Sub GridClick(sender As Object, e As EventArgs)
            Dim b As Button = DirectCast(sender, Button)
            CloseDropDown(b)
            DirectCast(b.Tag, RibbonGalleryItem).Selected = True
        End Sub

        Friend Sub OpenDropDown(anchor As Control)
            RaiseEvent DropDown(Me, EventArgs.Empty)
            If m_Popup Is Nothing Then m_Popup = New ContextMenuStrip()
            m_Popup.Items.Clear()
            If m_PopupGrid IsNot Nothing Then m_PopupGrid.Dispose()
            m_PopupGrid = Nothing
            If Items.Count > 0 Then
                m_PopupGrid = MakeGrid(Items.Count, Math.Max(1, Math.Min(Math.Max(m_VisibleItems, 4), 600 \ (m_ItemSize.Width + 2))))
                Dim host As New ToolStripControlHost(m_PopupGrid)
                GC.SuppressFinalize(host)
                host.AutoSize = False
                host.Size = m_PopupGrid.Size
                m_Popup.Items.Add(host)
                m_PopupGrid.Font = Control.DefaultFont
            End If
            AddMenuItems(m_Popup.Items, MenuItems)
            m_Popup.Show(anchor, New Point(0, anchor.Height))
        End Sub
    End Class

    Public Class RibbonGalleryItem
        Inherits RibbonItem

        ''' <summary>Whether this is its gallery's selected item; setting True selects it.</summary>
        Public Property Selected As Boolean
            Get
                Dim g As RibbonGallery = TryCast(m_Parent, RibbonGallery)
                Return g IsNot Nothing AndAlso g.SelectedItem Is Me
            End Get
            Set(value As Boolean)
                Dim g As RibbonGallery = TryCast(m_Parent, RibbonGallery)
                If g Is Nothing Then Return
                If value Then
                    g.SelectedIndex = g.Items.IndexOf(Me)
                ElseIf Selected Then
                    g.SelectedIndex = -1
                End If
            End Set
        End Property

        Friend Overrides Sub Refresh()
            Dim g As RibbonGallery = TryCast(m_Parent, RibbonGallery)
            If g IsNot Nothing Then g.Rebuild()
        End Sub
    End Class

    ''' <summary>A list of colours, as a colour picker shows them.</summary>
    Public Class RibbonColorPalette
        Inherits Collection(Of Color)

        Friend Event Changed As EventHandler

        Friend Property Name As String = ""

        Public Shared Function GetColorPalette(palette As OfficeColorPalette) As RibbonColorPalette
            Dim p As New RibbonColorPalette()
            Dim rgb() As Integer
            If palette = OfficeColorPalette.Office2010 Then
                ' Theme colours, then standard colours.
                rgb = {&HFFFFFF, &H0, &HEEECE1, &H1F497D, &H4F81BD, &HC0504D, &H9BBB59, &H8064A2, &H4BACC6, &HF79646,
                       &HC00000, &HFF0000, &HFFC000, &HFFFF00, &H92D050, &H0B050, &HB0F0, &H70C0, &H2060, &H7030A0}
            Else
                rgb = {&H0, &H808080, &H800000, &H808000, &H8000, &H8080, &H80, &H800080,
                       &HFFFFFF, &HC0C0C0, &HFF0000, &HFFFF00, &HFF00, &HFFFF, &HFF, &HFF00FF}
            End If
            For Each c As Integer In rgb
                p.Add(Color.FromArgb(255, Color.FromArgb(c)))
            Next
            Return p
        End Function

        Public Function Clone(name As String) As RibbonColorPalette
            Dim p As New RibbonColorPalette()
            p.Name = name
            For Each c As Color In Me
                p.Add(c)
            Next
            Return p
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As Color)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As Color)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' A grid of colour swatches, ColorsPerRow to a row; ExpandColors adds lighter and darker rows
    ''' under the first row. A pick sets Color and raises SelectedColorChanged.
    ''' </summary>
    Public Class RibbonColorPickerItem
        Inherits RibbonItem

        Private m_Palette As RibbonColorPalette
        Private m_Color As System.Drawing.Color = System.Drawing.Color.Black
        Private m_ColorsPerRow As Integer = 10
        Private m_Expand As Boolean
        Private m_LargeButtons As Boolean
        Private m_OfficePalette As Global.C1.Win.C1Ribbon.OfficeColorPalette = Global.C1.Win.C1Ribbon.OfficeColorPalette.Office2010

        Public Event SelectedColorChanged As EventHandler

        Public Sub New()
            Palette = RibbonColorPalette.GetColorPalette(m_OfficePalette)
        End Sub

        Public Property ColorsPerRow As Integer
            Get
                Return m_ColorsPerRow
            End Get
            Set(value As Integer)
                m_ColorsPerRow = Math.Max(1, value)
                Refresh()
            End Set
        End Property

        Public Property ExpandColors As Boolean
            Get
                Return m_Expand
            End Get
            Set(value As Boolean)
                m_Expand = value
                Refresh()
            End Set
        End Property

        Public Property LargeButtons As Boolean
            Get
                Return m_LargeButtons
            End Get
            Set(value As Boolean)
                m_LargeButtons = value
                Refresh()
            End Set
        End Property

        Public Property OfficeColorPalette As OfficeColorPalette
            Get
                Return m_OfficePalette
            End Get
            Set(value As OfficeColorPalette)
                m_OfficePalette = value
                Palette = RibbonColorPalette.GetColorPalette(value)
            End Set
        End Property

        Public Property Palette As RibbonColorPalette
            Get
                Return m_Palette
            End Get
            Set(value As RibbonColorPalette)
                If m_Palette IsNot Nothing Then RemoveHandler m_Palette.Changed, AddressOf PaletteChanged
                m_Palette = value
                If m_Palette IsNot Nothing Then AddHandler m_Palette.Changed, AddressOf PaletteChanged
                Refresh()
            End Set
        End Property

        Public Property Color As System.Drawing.Color
            Get
                Return m_Color
            End Get
            Set(value As System.Drawing.Color)
                m_Color = value
                Refresh()
            End Set
        End Property

        Private Sub PaletteChanged(sender As Object, e As EventArgs)
            Refresh()
        End Sub

        Friend Overrides Function CreateView() As Control
            Return New SwatchGrid(AddressOf Pick)
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            Dim colors As New List(Of System.Drawing.Color)()
            If m_Palette IsNot Nothing Then colors.AddRange(m_Palette)
            If m_Expand Then
                Dim first As List(Of System.Drawing.Color) = colors.Take(m_ColorsPerRow).ToList()
                Dim shades As New List(Of System.Drawing.Color)()
                For Each f As Double In {0.8, 0.6, 0.4, -0.25, -0.5}
                    shades.AddRange(first.Select(Function(c) Shade(c, f)))
                Next
                colors.InsertRange(first.Count, shades)
            End If
            DirectCast(v, SwatchGrid).SetColors(colors, m_ColorsPerRow, If(m_LargeButtons, 20, 14), m_Color)
        End Sub

        ''' <summary>f above 0 blends towards white by f; below 0 darkens by -f.</summary>
        Private Shared Function Shade(c As System.Drawing.Color, f As Double) As System.Drawing.Color
            Dim m As Func(Of Integer, Integer) = Function(x) CInt(If(f > 0, x + (255 - x) * f, x * (1 + f)))
            Return System.Drawing.Color.FromArgb(m(c.R), m(c.G), m(c.B))
        End Function

        Private Sub Pick(c As System.Drawing.Color)
            m_Color = c
            Refresh()
            CloseDropDown(m_View)
            RaiseEvent SelectedColorChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Draws colour swatches in rows and reports the one clicked.</summary>
    Friend Class SwatchGrid
        Inherits Control

        Private m_Colors As New List(Of Color)()
        Private m_Cols As Integer = 10
        Private m_Cell As Integer = 14
        Private m_Selected As Color
        Private ReadOnly m_Pick As Action(Of Color)

        Friend Sub New(pick As Action(Of Color))
            m_Pick = pick
            DoubleBuffered = True
            BackColor = Color.White
        End Sub

        Friend Sub SetColors(colors As List(Of Color), cols As Integer, cell As Integer, selected As Color)
            m_Colors = colors
            m_Cols = cols
            m_Cell = cell
            m_Selected = selected
            Dim rows As Integer = CInt(Math.Ceiling(colors.Count / cols))
            Size = New Size(cols * (cell + 2) + 2, Math.Max(4, rows * (cell + 2) + 2))
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            For i As Integer = 0 To m_Colors.Count - 1
                Dim r As New Rectangle(2 + (i Mod m_Cols) * (m_Cell + 2), 2 + (i \ m_Cols) * (m_Cell + 2), m_Cell - 1, m_Cell - 1)
                Using br As New SolidBrush(m_Colors(i))
                    e.Graphics.FillRectangle(br, r)
                End Using
                e.Graphics.DrawRectangle(If(m_Colors(i).ToArgb() = m_Selected.ToArgb(), Pens.OrangeRed, Pens.Gray), r)
            Next
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim col As Integer = (e.X - 2) \ (m_Cell + 2), row As Integer = (e.Y - 2) \ (m_Cell + 2)
            Dim i As Integer = row * m_Cols + col
            If e.X >= 2 AndAlso e.Y >= 2 AndAlso col < m_Cols AndAlso i < m_Colors.Count Then m_Pick(m_Colors(i))
        End Sub
    End Class

    ''' <summary>Puts any WinForms control on the ribbon. Text, Width, Font and colours go to the control.</summary>
    Public Class RibbonControlHost
        Inherits RibbonItem

        Private ReadOnly m_Control As System.Windows.Forms.Control

        Public Sub New(control As System.Windows.Forms.Control)
            m_Control = control
        End Sub

        Public ReadOnly Property Control As System.Windows.Forms.Control
            Get
                Return m_Control
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return m_Control.Text
            End Get
            Set(value As String)
                m_Control.Text = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_Control.Width
            End Get
            Set(value As Integer)
                m_Control.Width = value
                Refresh()
            End Set
        End Property

        Public Property Font As Font
            Get
                Return m_Control.Font
            End Get
            Set(value As Font)
                m_Control.Font = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return m_Control.BackColor
            End Get
            Set(value As Color)
                m_Control.BackColor = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return m_Control.ForeColor
            End Get
            Set(value As Color)
                m_Control.ForeColor = value
            End Set
        End Property

        Friend Overrides Function CreateView() As System.Windows.Forms.Control
            Return m_Control
        End Function

        Friend Overrides Sub UpdateView(v As System.Windows.Forms.Control)
        End Sub

        Friend Overrides Function CreateMenuItem() As ToolStripItem
            Return New ToolStripControlHost(m_Control)
        End Function
    End Class

End Namespace
