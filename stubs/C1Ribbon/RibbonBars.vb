' Stand-in for the ribbon library (C1.Win.C1Ribbon): the ribbon and status bar controls and the
' containers they hold (tabs, groups, toolbars, application menu), built on plain WinForms controls.
Namespace C1.Win.C1Ribbon

    ''' <summary>
    ''' The ribbon: docked at the top, a strip with the application menu button, one header per tab and
    ''' the configuration toolbar, and under it the page of the selected tab.
    ''' </summary>
    Public Class C1Ribbon
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly m_Strip As New Panel()
        Private ReadOnly m_Body As New Panel()
        Private m_AppMenu As RibbonApplicationMenu
        Private m_Config As RibbonConfigToolBar
        Private m_Selected As RibbonTab
        Private m_Init As Boolean

        Public Sub New()
            Dock = DockStyle.Top
            Height = 118
            m_Strip.Dock = DockStyle.Top
            m_Strip.Height = 26
            m_Strip.BackColor = Color.FromArgb(232, 232, 232)
            m_Body.Dock = DockStyle.Fill
            m_Body.BackColor = Color.FromArgb(250, 250, 250)
            m_Body.AutoScroll = True
            Controls.Add(m_Body)
            Controls.Add(m_Strip)
            AddHandler m_Strip.Layout, AddressOf StripLayout
            AddHandler m_Body.Layout, Sub(s, e) FitHeight()
            Tabs = New RibbonItemCollectionBase(Of RibbonTab)(Nothing, Me, AddressOf Rebuild)
        End Sub

        Public ReadOnly Property Tabs As RibbonItemCollectionBase(Of RibbonTab)
        ''' <summary>
        ''' AutoSizeElement and VisualStyle are only stored in this stub and never read. In the
        ''' library, VisualStyle changes how the ribbon is drawn.
        ''' </summary>
        Public Property AutoSizeElement As Global.C1.Framework.AutoSizeElement
        Public Property VisualStyle As VisualStyle
        Public Property QatHolder As RibbonQat
        Public Property TopToolBarHolder As RibbonTopToolBar
        Public Property BottomToolBarHolder As RibbonBottomToolBar

        Public Property ApplicationMenuHolder As RibbonApplicationMenu
            Get
                Return m_AppMenu
            End Get
            Set(value As RibbonApplicationMenu)
                m_AppMenu = value
                If value IsNot Nothing Then value.m_Host = Me
                Rebuild()
            End Set
        End Property

        Public Property ConfigToolBarHolder As RibbonConfigToolBar
            Get
                Return m_Config
            End Get
            Set(value As RibbonConfigToolBar)
                m_Config = value
                If value IsNot Nothing Then value.m_Host = Me
                Rebuild()
            End Set
        End Property

        Friend ReadOnly Property SelectedTab As RibbonTab
            Get
                Return m_Selected
            End Get
        End Property

        Friend Sub SelectTab(t As RibbonTab)
            m_Selected = t
            For Each tab As RibbonTab In Tabs
                tab.Refresh()
            Next
            FitHeight()
        End Sub

        ''' <summary>The ribbon sets its own height: the strip, the groups and, when the page is wider than the ribbon, a scroll bar.</summary>
        Private Function NeededHeight(width As Integer, height As Integer) As Integer
            If m_Strip Is Nothing Then Return height
            Dim pageWidth As Integer = If(m_Selected Is Nothing, 0, m_Selected.View.Width)
            Return m_Strip.Height + RibbonItem.GroupHeight + 26 + If(pageWidth > width, SystemInformation.HorizontalScrollBarHeight, 0)
        End Function

        Private Sub FitHeight()
            If Height <> NeededHeight(Width, Height) Then Height = NeededHeight(Width, Height)
        End Sub

        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            MyBase.SetBoundsCore(x, y, width, NeededHeight(width, height), specified)
        End Sub

        Private Sub Rebuild()
            If m_Init Then Return
            SuspendLayout()
            m_Strip.Controls.Clear()
            m_Body.Controls.Clear()
            If m_AppMenu IsNot Nothing Then m_Strip.Controls.Add(m_AppMenu.View)
            For Each t As RibbonTab In Tabs
                m_Strip.Controls.Add(t.Header)
                m_Body.Controls.Add(t.View)
            Next
            If m_Config IsNot Nothing Then m_Strip.Controls.Add(m_Config.View)
            If m_Selected Is Nothing OrElse Not Tabs.Contains(m_Selected) Then m_Selected = Tabs.FirstOrDefault(Function(t) t.Visible)
            ResumeLayout(True)
            SelectTab(m_Selected)
            m_Strip.PerformLayout()
        End Sub

        Private Sub StripLayout(sender As Object, e As LayoutEventArgs)
            Dim x As Integer = 2
            If m_AppMenu IsNot Nothing AndAlso m_AppMenu.Visible Then Place(m_AppMenu.View, x)
            For Each t As RibbonTab In Tabs
                If t.Visible Then Place(t.Header, x)
            Next
            If m_Config IsNot Nothing Then
                Dim v As Control = m_Config.View
                v.Location = New Point(m_Strip.Width - v.Width - 2, (m_Strip.Height - v.Height) \ 2)
            End If
        End Sub

        Private Sub Place(c As Control, ByRef x As Integer)
            c.Location = New Point(x, m_Strip.Height - c.Height)
            x += c.Width + 2
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Init = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Init = False
            Rebuild()
        End Sub

        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            Return New RibbonAccessible(Me)
        End Function

        ''' <summary>Lists the ribbon's named buttons (tab headers, menus, items) so they can be found by name and clicked.</summary>
        Private Class RibbonAccessible
            Inherits ControlAccessibleObject

            Private ReadOnly m_Ribbon As C1Ribbon

            Public Sub New(r As C1Ribbon)
                MyBase.New(r)
                m_Ribbon = r
            End Sub

            Private Function Named() As List(Of Button)
                Dim found As New List(Of Button)()
                Dim todo As New Stack(Of Control)()
                todo.Push(m_Ribbon)
                Do While todo.Count > 0
                    For Each c As Control In todo.Pop().Controls
                        If TypeOf c Is Button AndAlso c.AccessibleName <> "" Then found.Add(DirectCast(c, Button))
                        todo.Push(c)
                    Next
                Loop
                Return found
            End Function

            Public Overrides Function GetChildCount() As Integer
                Return Named().Count
            End Function

            Public Overrides Function GetChild(index As Integer) As AccessibleObject
                Return New ButtonAccessible(Named()(index))
            End Function
        End Class

        Private Class ButtonAccessible
            Inherits AccessibleObject

            Private ReadOnly m_Button As Button

            Public Sub New(b As Button)
                m_Button = b
            End Sub

            Public Overrides Property Name As String
                Get
                    Return m_Button.AccessibleName
                End Get
                Set(value As String)
                End Set
            End Property

            Public Overrides Function GetChildCount() As Integer
                Return 0
            End Function

            Public Overrides Sub DoDefaultAction()
                m_Button.PerformClick()
            End Sub
        End Class
    End Class

    ''' <summary>The status bar: docked at the bottom, its left pane items on the left, the right pane items on the right.</summary>
    Public Class C1StatusBar
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly m_Left As New ItemPanel(False)
        Private ReadOnly m_Right As New ItemPanel(False)
        Private m_Init As Boolean

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 22
            BackColor = Color.FromArgb(232, 232, 232)
            Controls.Add(m_Left)
            Controls.Add(m_Right)
            LeftPaneItems = New RibbonItemCollection(Nothing, Me, AddressOf Rebuild)
            RightPaneItems = New RibbonItemCollection(Nothing, Me, AddressOf Rebuild)
        End Sub

        Public ReadOnly Property LeftPaneItems As RibbonItemCollection
        Public ReadOnly Property RightPaneItems As RibbonItemCollection
        Public Property AutoSizeElement As Global.C1.Framework.AutoSizeElement
        Public Property VisualStyle As VisualStyle

        Private Sub Rebuild()
            If m_Init Then Return
            m_Left.Fill(LeftPaneItems)
            m_Right.Fill(RightPaneItems)
            PerformLayout()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            m_Left.Location = New Point(2, (Height - m_Left.Height) \ 2)
            m_Right.Location = New Point(Width - m_Right.Width - 2, (Height - m_Right.Height) \ 2)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Init = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Init = False
            Rebuild()
        End Sub
    End Class

    ''' <summary>A tab: a header in the ribbon's strip and a page that shows its groups in a row.</summary>
    Public Class RibbonTab
        Inherits RibbonItem

        Private m_Header As Button

        Public Sub New()
            Groups = New RibbonItemCollectionBase(Of RibbonGroup)(Me, Nothing, AddressOf GroupsChanged)
        End Sub

        Public ReadOnly Property Groups As RibbonItemCollectionBase(Of RibbonGroup)

        Private Sub GroupsChanged()
            If m_View IsNot Nothing Then DirectCast(m_View, ItemPanel).Fill(Groups)
        End Sub

        Friend ReadOnly Property Header As Button
            Get
                If m_Header Is Nothing Then
                    m_Header = NewButton()
                    AddHandler m_Header.Click, Sub(s, e) Ribbon?.SelectTab(Me)
                End If
                Return m_Header
            End Get
        End Property

        Friend Overrides Function CreateView() As Control
            Dim p As New ItemPanel(False)
            p.Location = New Point(0, 2)
            p.Fill(Groups)
            Return p
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            Dim r As C1Ribbon = Ribbon
            Dim shown As Boolean = Visible AndAlso r IsNot Nothing AndAlso r.SelectedTab Is Me
            v.Visible = shown
            If m_Header Is Nothing Then Return
            m_Header.Text = Text
            m_Header.Size = New Size(TextRenderer.MeasureText(Text, m_Header.Font).Width + 16, 24)
            m_Header.Enabled = Enabled
            m_Header.Visible = Visible
            m_Header.AccessibleName = Name
            m_Header.BackColor = If(shown, Color.FromArgb(250, 250, 250), Color.Transparent)
            If m_Header.Parent IsNot Nothing Then m_Header.Parent.PerformLayout()
        End Sub
    End Class

    ''' <summary>A group on a tab: its items in columns, its caption under them.</summary>
    Public Class RibbonGroup
        Inherits RibbonToolBar

        ''' <summary>The image a collapsed group would show.</summary>
        Public Property Image As Image

        Friend Overrides Function CreateView() As Control
            Dim p As New ItemPanel(True)
            p.Fill(Items)
            Return p
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            DirectCast(v, ItemPanel).Caption = Text
        End Sub
    End Class

    ''' <summary>A toolbar: small items in one row.</summary>
    Public Class RibbonToolBar
        Inherits RibbonItem

        Public Sub New()
            Items = New RibbonItemCollection(Me, Nothing, AddressOf ItemsChanged)
        End Sub

        Public ReadOnly Property Items As RibbonItemCollection

        Private Sub ItemsChanged()
            If m_View IsNot Nothing Then DirectCast(m_View, ItemPanel).Fill(Items)
        End Sub

        Friend Overrides Function CreateView() As Control
            Dim p As New ItemPanel(False)
            p.Fill(Items)
            Return p
        End Function

        Friend Overrides Sub UpdateView(v As Control)
        End Sub
    End Class

    ''' <summary>The toolbar at the right of the ribbon's tab strip.</summary>
    Public Class RibbonConfigToolBar
        Inherits RibbonToolBar
    End Class

    ''' <summary>The quick access toolbar holder (kept, not shown).</summary>
    Public Class RibbonQat
        Inherits RibbonToolBar

        ''' <summary>
        ''' Stored but without effect here, since this stub never shows the quick access toolbar. In
        ''' the library it places that toolbar below the ribbon.
        ''' </summary>
        Public Property BelowRibbon As Boolean
    End Class

    ''' <summary>The toolbar holder above the tabs (kept, not shown).</summary>
    Public Class RibbonTopToolBar
        Inherits RibbonToolBar
    End Class

    ''' <summary>The toolbar holder under the ribbon (kept, not shown).</summary>
    Public Class RibbonBottomToolBar
        Inherits RibbonToolBar
    End Class

    ''' <summary>The application menu: a button at the left of the tab strip that drops down its left pane items, then the right pane items.</summary>
    Public Class RibbonApplicationMenu
        Inherits RibbonItem

        Private m_Popup As ContextMenuStrip

        Public Sub New()
            ' No change callback is passed here, unlike the other collections. The popup is
            ' rebuilt from both panes on each click instead, as a plain context menu rather than
            ' the library's two-pane application menu.
            LeftPaneItems = New RibbonItemCollection(Me, Nothing, Nothing)
            RightPaneItems = New RibbonItemCollection(Me, Nothing, Nothing)
        End Sub

        Public ReadOnly Property LeftPaneItems As RibbonItemCollection
        Public ReadOnly Property RightPaneItems As RibbonItemCollection

        Friend Overrides Function CreateView() As Control
            Dim b As Button = NewButton()
            AddHandler b.Click, Sub(s, e) ShowPanes(b)
            Return b
        End Function

        Friend Overrides Sub UpdateView(v As Control)
            ShowOn(DirectCast(v, Button), Text)
            v.BackColor = Color.FromArgb(43, 87, 154)
            v.ForeColor = Color.White
            ' Mono draws no text in a shorter button here.
            v.Height = 24
        End Sub

        Private Sub ShowPanes(anchor As Control)
            If m_Popup Is Nothing Then
                m_Popup = New ContextMenuStrip()
                m_Popup.ImageScalingSize = New Size(32, 32)
            End If
            m_Popup.Items.Clear()
            AddMenuItems(m_Popup.Items, LeftPaneItems)
            If RightPaneItems.Count > 0 Then
                m_Popup.Items.Add(New ToolStripSeparator())
                AddMenuItems(m_Popup.Items, RightPaneItems)
            End If
            m_Popup.Show(anchor, New Point(0, anchor.Height))
        End Sub
    End Class

End Namespace
