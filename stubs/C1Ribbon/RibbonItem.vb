' Stand-in for the ribbon library (C1.Win.C1Ribbon, C1.Framework): the enums, the item base, the item
' collections and the panels that lay the items out, built on plain WinForms controls.
Namespace C1.Framework

    ''' <summary>
    ''' The library's AutoSizeElement also names other elements, while this stub declares Width
    ''' alone.
    ''' </summary>
    Public Enum AutoSizeElement
        Width = 1
    End Enum

End Namespace

Namespace C1.Win.C1Ribbon

    ''' <summary>
    ''' This stub declares only Custom, whereas the library's VisualStyle also lists its built-in
    ''' styles, so code that sets one of those does not compile against this stub.
    ''' </summary>
    Public Enum VisualStyle
        Custom
    End Enum

    Public Enum SupportedGroupSizing
        TextAlwaysVisible = 1
        LargeImageOnly = 2
    End Enum

    Public Enum TextImageRelation
        ImageBeforeText
        ImageAboveText
    End Enum

    Public Enum RibbonComboBoxStyle
        DropDown
        DropDownList
    End Enum

    ''' <summary>
    ''' This stub knows only Basic and Office2010, while the library's enum names many more
    ''' palettes.
    ''' </summary>
    Public Enum OfficeColorPalette
        Basic
        Office2010
    End Enum

    ''' <summary>
    ''' Base of every ribbon element. An item keeps its own state and makes its WinForms control (its
    ''' view) the first time a container shows it; in a drop-down menu it shows as a ToolStripItem.
    ''' </summary>
    <ToolboxItem(False), DesignTimeVisible(False)>
    Public Class RibbonItem
        Inherits Component

        Friend Const GroupHeight As Integer = 66
        Friend Shared ReadOnly Tips As New ToolTip()
        Friend Shared ReadOnly Highlight As Color = Color.FromArgb(204, 228, 247)

        Friend m_Text As String = ""
        Private m_Small As Image
        Private m_Large As Image
        Private m_ToolTip As String = ""
        Private m_Enabled As Boolean = True
        Private m_Visible As Boolean = True
        Private m_Relation As TextImageRelation
        Friend m_Parent As RibbonItem
        Friend m_Host As Control
        Friend m_Siblings As IEnumerable
        Friend m_View As Control
        Friend m_Syncing As Boolean

        Public Event Click As EventHandler

        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property SupportedGroupSizing As SupportedGroupSizing

        Public Overridable Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = If(value, "")
                Refresh()
            End Set
        End Property

        Public Property SmallImage As Image
            Get
                Return m_Small
            End Get
            Set(value As Image)
                m_Small = value
                Refresh()
            End Set
        End Property

        Public Property LargeImage As Image
            Get
                Return m_Large
            End Get
            Set(value As Image)
                m_Large = value
                Refresh()
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return m_ToolTip
            End Get
            Set(value As String)
                m_ToolTip = If(value, "")
                Refresh()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(value As Boolean)
                m_Enabled = value
                Refresh()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                Refresh()
            End Set
        End Property

        Public Property TextImageRelation As TextImageRelation
            Get
                Return m_Relation
            End Get
            Set(value As TextImageRelation)
                m_Relation = value
                Refresh()
            End Set
        End Property

        ''' <summary>The ribbon that holds this item, found through the owners up to the top collection.</summary>
        Public ReadOnly Property Ribbon As C1Ribbon
            Get
                Dim i As RibbonItem = Me
                Do While i.m_Parent IsNot Nothing
                    i = i.m_Parent
                Loop
                Return TryCast(i.m_Host, C1Ribbon)
            End Get
        End Property

        ''' <summary>
        ''' Each item here builds a plain WinForms control as its view the first time it is asked
        ''' for, whereas the library's ribbon paints its items itself and gives a real control only
        ''' to hosted controls.
        ''' </summary>
        Friend ReadOnly Property View As Control
            Get
                If m_View Is Nothing Then
                    m_View = CreateView()
                    Refresh()
                End If
                Return m_View
            End Get
        End Property

        ''' <summary>A group (or the application menu) shows the large image; toolbars and bars the small one.</summary>
        Friend ReadOnly Property IsLarge As Boolean
            Get
                Return m_Large IsNot Nothing AndAlso (TypeOf m_Parent Is RibbonGroup OrElse TypeOf m_Parent Is RibbonApplicationMenu)
            End Get
        End Property

        Friend ReadOnly Property MenuImage As Image
            Get
                If IsLarge Then Return If(m_Large, m_Small)
                Return If(m_Small, m_Large)
            End Get
        End Property

        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Friend Overridable Sub OnViewClick()
            PerformClick()
        End Sub

        Friend Overridable Function CreateView() As Control
            Dim b As Button = NewButton()
            AddHandler b.Click, Sub(s, e) OnViewClick()
            Return b
        End Function

        Friend Overridable Sub UpdateView(v As Control)
            Dim b As ButtonBase = TryCast(v, ButtonBase)
            If b IsNot Nothing Then ShowOn(b, m_Text)
        End Sub

        Friend Overridable Function CreateMenuItem() As ToolStripItem
            Return New ToolStripControlHost(View)
        End Function

        ''' <summary>Pushes the item's state to its view, if it has one, and lays its container out again.</summary>
        Friend Overridable Sub Refresh()
            If m_View Is Nothing Then Return
            m_Syncing = True
            Try
                m_View.Enabled = m_Enabled
                m_View.Visible = m_Visible
                If Name <> "" Then m_View.AccessibleName = Name
                Tips.SetToolTip(m_View, m_ToolTip)
                UpdateView(m_View)
            Finally
                m_Syncing = False
            End Try
            If m_View.Parent IsNot Nothing Then m_View.Parent.PerformLayout()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso m_View IsNot Nothing Then
                m_View.Dispose()
                m_View = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        Friend Shared Function NewButton() As Button
            Dim b As New Button()
            b.FlatStyle = FlatStyle.Flat
            b.FlatAppearance.BorderSize = 0
            b.FlatAppearance.MouseOverBackColor = Highlight
            b.UseVisualStyleBackColor = False
            b.BackColor = Color.Transparent
            b.Margin = Padding.Empty
            Return b
        End Function

        ''' <summary>Scales an image down (keeping its shape) so neither side exceeds max.</summary>
        Friend Shared Function Fit(img As Image, max As Integer) As Image
            If img Is Nothing OrElse max < 1 OrElse (img.Width <= max AndAlso img.Height <= max) Then Return img
            Dim f As Double = Math.Min(max / img.Width, max / img.Height)
            Return New Bitmap(img, Math.Max(1, CInt(img.Width * f)), Math.Max(1, CInt(img.Height * f)))
        End Function

        ''' <summary>Shows text and image on a button and sizes it: large items fill the group's height.</summary>
        Friend Sub ShowOn(b As ButtonBase, text As String)
            Dim large As Boolean = IsLarge
            Dim img As Image = Fit(MenuImage, If(large, 32, 16))
            Dim above As Boolean = large OrElse m_Relation = TextImageRelation.ImageAboveText
            b.Image = img
            b.Text = text
            If img Is Nothing OrElse text = "" Then
                b.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
            ElseIf above Then
                b.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
            Else
                b.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
            End If
            Dim ts As Size = If(text = "", Size.Empty, TextRenderer.MeasureText(text, b.Font))
            Dim isz As Size = If(img Is Nothing, Size.Empty, img.Size)
            Dim w, h As Integer
            If above Then
                w = Math.Max(ts.Width, isz.Width)
                h = ts.Height + isz.Height
            Else
                w = ts.Width + isz.Width
                h = Math.Max(ts.Height, isz.Height)
            End If
            b.Size = New Size(Math.Max(22, w + 10), If(large, GroupHeight, Math.Max(22, h + 6)))
        End Sub

        ''' <summary>Adds the menu form of each item to a drop-down.</summary>
        Friend Shared Sub AddMenuItems(target As ToolStripItemCollection, items As IEnumerable)
            For Each it As RibbonItem In items
                Dim mi As ToolStripItem = it.CreateMenuItem()
                ' A dropped ToolStripControlHost would dispose the item's control when finalized.
                GC.SuppressFinalize(mi)
                mi.Name = it.Name
                mi.Enabled = it.Enabled
                mi.Available = it.Visible
                If it.ToolTip <> "" Then mi.ToolTipText = it.ToolTip
                target.Add(mi)
            Next
        End Sub

        ''' <summary>Shows items in a drop-down under a control.</summary>
        Friend Shared Sub ShowMenu(ByRef popup As ContextMenuStrip, items As IEnumerable, anchor As Control)
            If popup Is Nothing Then popup = New RibbonDropDown()
            popup.Items.Clear()
            AddMenuItems(popup.Items, items)
            popup.Show(anchor, New Point(0, anchor.Height))
        End Sub

        ''' <summary>Closes the drop-down a control sits in, once a pick in it is made.</summary>
        Friend Shared Sub CloseDropDown(c As Control)
            Do While c IsNot Nothing AndAlso Not TypeOf c Is ToolStripDropDown
                c = c.Parent
            Loop
            If c IsNot Nothing Then DirectCast(c, ToolStripDropDown).Close()
        End Sub
    End Class

    ''' <summary>A drop-down whose hosted controls get the keys typed into them, Enter included.</summary>
    Friend Class RibbonDropDown
        Inherits ContextMenuStrip

        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            If Items.OfType(Of ToolStripControlHost)().Any(Function(h) h.Control.ContainsFocus) Then Return False
            Return MyBase.ProcessDialogKey(keyData)
        End Function
    End Class

    ''' <summary>Items of one owner; adding sets the owner, and every change tells the owner to show them again.</summary>
    Public Class RibbonItemCollectionBase(Of T As RibbonItem)
        Inherits Collection(Of T)

        Private ReadOnly m_Owner As RibbonItem
        Private ReadOnly m_Host As Control
        Private ReadOnly m_Changed As Action

        Friend Sub New(owner As RibbonItem, host As Control, changed As Action)
            m_Owner = owner
            m_Host = host
            m_Changed = changed
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Attach(item)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            Me(index).m_Parent = Nothing
            MyBase.SetItem(index, item)
            Attach(item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).m_Parent = Nothing
            MyBase.RemoveItem(index)
            m_Changed?.Invoke()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each i As T In Me
                i.m_Parent = Nothing
            Next
            MyBase.ClearItems()
            m_Changed?.Invoke()
        End Sub

        Private Sub Attach(item As T)
            item.m_Parent = m_Owner
            item.m_Host = m_Host
            item.m_Siblings = Me
            item.Refresh()
            m_Changed?.Invoke()
        End Sub

        Public Sub ClearAndDisposeItems()
            Dim old() As T = Me.ToArray()
            Clear()
            For Each i As T In old
                i.Dispose()
            Next
        End Sub
    End Class

    Public Class RibbonItemCollection
        Inherits RibbonItemCollectionBase(Of RibbonItem)

        Friend Sub New(owner As RibbonItem, host As Control, changed As Action)
            MyBase.New(owner, host, changed)
        End Sub

        ''' <summary>Adds a button with this text and returns it.</summary>
        Public Overloads Function Add(text As String) As RibbonItem
            Dim b As New RibbonButton()
            b.Text = text
            MyBase.Add(b)
            Return b
        End Function
    End Class

    Public Class RibbonGalleryItemCollection
        Inherits RibbonItemCollectionBase(Of RibbonGalleryItem)

        Friend Sub New(owner As RibbonItem, changed As Action)
            MyBase.New(owner, Nothing, changed)
        End Sub

        Public Overloads Function Add(text As String) As RibbonGalleryItem
            Dim g As New RibbonGalleryItem()
            g.Text = text
            MyBase.Add(g)
            Return g
        End Function
    End Class

    ''' <summary>
    ''' Lays item views out: in a row (toolbars, tab pages, bars) or, for a group, in columns of the
    ''' group's height with the group's caption under them.
    ''' </summary>
    Friend Class ItemPanel
        Inherits Panel

        Private ReadOnly m_Group As Boolean
        Private m_Items As New List(Of RibbonItem)
        Private m_Busy As Boolean
        Private m_Caption As String = ""

        Friend Sub New(group As Boolean)
            m_Group = group
            Margin = Padding.Empty
            ResizeRedraw = True
        End Sub

        Friend Property Caption As String
            Get
                Return m_Caption
            End Get
            Set(value As String)
                m_Caption = value
                Invalidate()
                PerformLayout()
            End Set
        End Property

        Friend Sub Fill(items As IEnumerable)
            SuspendLayout()
            Controls.Clear()
            m_Items = items.Cast(Of RibbonItem)().ToList()
            For Each it As RibbonItem In m_Items
                Controls.Add(it.View)
            Next
            ResumeLayout(False)
            PerformLayout()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If m_Busy Then Return
            m_Busy = True
            Try
                Dim shown As List(Of Control) = (From it In m_Items Where it.Visible Select it.View).ToList()
                Dim w, h As Integer
                If m_Group Then
                    Dim x As Integer = 3, y As Integer = 0, colW As Integer = 0
                    For Each c As Control In shown
                        If TypeOf c Is SeparatorLine Then c.Height = RibbonItem.GroupHeight
                        If y > 0 AndAlso y + c.Height > RibbonItem.GroupHeight Then
                            x += colW + 3
                            y = 0
                            colW = 0
                        End If
                        c.Location = New Point(x, 2 + y)
                        y += c.Height + 1
                        colW = Math.Max(colW, c.Width)
                    Next
                    w = Math.Max(x + colW + 4, TextRenderer.MeasureText(m_Caption, Font).Width + 10)
                    h = RibbonItem.GroupHeight + 20
                Else
                    For Each c As Control In shown
                        If Not TypeOf c Is SeparatorLine Then h = Math.Max(h, c.Height)
                    Next
                    For Each c As Control In shown
                        If TypeOf c Is SeparatorLine Then c.Height = h
                        c.Location = New Point(w, (h - c.Height) \ 2)
                        w += c.Width + 1
                    Next
                End If
                If Size <> New Size(w, h) Then
                    Size = New Size(w, h)
                    If Parent IsNot Nothing Then Parent.PerformLayout()
                End If
            Finally
                m_Busy = False
            End Try
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not m_Group Then Return
            TextRenderer.DrawText(e.Graphics, m_Caption, Font, New Rectangle(0, Height - 18, Width - 2, 16), Color.DimGray, TextFormatFlags.HorizontalCenter)
            e.Graphics.DrawLine(Pens.Silver, Width - 1, 3, Width - 1, Height - 3)
        End Sub
    End Class

    ''' <summary>The view of a separator: a thin vertical line.</summary>
    Friend Class SeparatorLine
        Inherits Control

        Friend Sub New()
            Size = New Size(5, 20)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.DrawLine(Pens.Silver, 2, 2, 2, Height - 3)
        End Sub
    End Class

End Namespace
