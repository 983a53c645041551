' Connects a set of ribbon text-formatting controls to the first selected graphics object,
' provided that object is a TextObjectBase. UpdateTextUI copies the object's font, size, weight,
' style, alignment, wrapping, reading direction, uppercase effect, decorations, auto-size and line
' spacing into the controls, between BeginUpdate and EndUpdate. The event handlers go the other
' way: each writes one property back to the object, usually inside a CreateUndo scope, and each
' returns early while Updating is true. The constructor stores the controls, builds the size list,
' the line-height track bar and the auto-size menu, then syncs once. The m_HAlign and m_VAlign
' arrays keep the alignment buttons mutually exclusive.
Imports GraphicsEngine
Imports C1.Win.C1Ribbon

Public Class UITextManager
    Inherits UIManagerBase

    Private WithEvents m_Font As UIFontComboBox
    Private WithEvents m_Size As ComboBox
    Private WithEvents m_FontWeight As RibbonComboBox

    Private WithEvents m_Italic As RibbonToggleButton
    Private WithEvents m_Underline As RibbonToggleButton
    Private WithEvents m_Strikethrough As RibbonToggleButton

    Private WithEvents m_Left As RibbonToggleButton
    Private WithEvents m_Center As RibbonToggleButton
    Private WithEvents m_Right As RibbonToggleButton
    Private WithEvents m_Justify As RibbonToggleButton
    Private WithEvents m_RTL As RibbonToggleButton

    Private WithEvents m_Top As RibbonToggleButton
    Private WithEvents m_Middle As RibbonToggleButton
    Private WithEvents m_Bottom As RibbonToggleButton

    Private WithEvents m_WordWrapping As RibbonToggleButton
    Private WithEvents m_Uppercase As RibbonToggleButton

    ''' <summary>
    ''' Created in the constructor and owned here; DisposeInternal disposes it.
    ''' </summary>
    Private m_FontList As GraphicsFontDisplayList
    ''' <summary>
    ''' Filled in the constructor with the four horizontal buttons, in Left, Center, Right, Justify
    ''' order, so SetHAlignToggle can press one and release the rest.
    ''' </summary>
    Private m_HAlign() As RibbonToggleButton
    Private m_VAlign() As RibbonToggleButton

    ''' <summary>
    ''' Its items are built in the constructor, one toggle per GraphicsAutoSize value, and each
    ''' item's Tag holds that value.
    ''' </summary>
    Private m_AutoSize As RibbonMenu

    ''' <summary>
    ''' The host wraps the track bar that is added to the line-height menu; m_LineHeightValue is
    ''' that bar, holding line spacing as a percent.
    ''' </summary>
    Private m_LineHeightHost As UITrackBarControlHost
    Private WithEvents m_LineHeightValue As UITrackTextBar

    ''' <summary>
    ''' Refreshes the text controls before the base refresh runs.
    ''' </summary>
    Protected Overrides Sub UpdateUI()
        UpdateTextUI()
        MyBase.UpdateUI()
    End Sub

    ''' <summary>
    ''' Only text that Single.TryParse accepts is applied. For example, "10.5" sets FontSize to
    ''' 10.5, while "12a" is ignored and leaves the object unchanged.
    ''' </summary>
    Private Sub m_Size_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Size.TextChanged
        If Me.Updating Then
            Return
        End If
        Dim obj As TextObjectBase = GetTextObject()
        If obj IsNot Nothing Then
            Dim fontSize As Single = 0
            If (Single.TryParse(m_Size.Text, fontSize) = True) Then
                Using us As IDisposable = CreateUndo("字号")
                    obj.FontSize = fontSize
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks only at the object returned by GetFirstObject. It returns Nothing when there is no
    ''' such object or when that object is not a TextObjectBase, and every handler treats Nothing as
    ''' a reason to do nothing.
    ''' </summary>
    Private Function GetTextObject() As TextObjectBase
        Dim obj As GraphicsObject = Me.GetFirstObject
        Dim result As TextObjectBase
        If (obj IsNot Nothing AndAlso TypeOf obj Is TextObjectBase) Then
            result = DirectCast(obj, TextObjectBase)
        Else
            result = Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Pushes the current text object's state into every control. When there is no text object, it
    ''' only calls SetGroups(False).
    ''' </summary>
    Private Sub UpdateTextUI()
        Me.BeginUpdate()
        Dim obj As TextObjectBase = Me.GetTextObject()
        If (obj IsNot Nothing) Then
            SetGroups(True)
            ' 任意选中一个文字对象，都不禁用文字编辑工具
            Me.m_Font.Text = GraphicsFontBase.GetDisplayName(obj.FontFamily, obj.FontStretch)
            Me.m_Size.Text = CStr(obj.FontSize)

            ' There is no Case Else, so an alignment outside these four leaves the buttons as they
            ' were.
            Select Case obj.TextAlign
                Case GraphicsTextAlign.Left
                    SetHAlignToggle(m_Left)
                Case GraphicsTextAlign.Center
                    SetHAlignToggle(m_Center)
                Case GraphicsTextAlign.Right
                    SetHAlignToggle(m_Right)
                Case GraphicsTextAlign.Justify
                    SetHAlignToggle(m_Justify)
            End Select

            ' Only Regular and Italic are mapped; any other style leaves the italic button
            ' unchanged.
            Select Case obj.FontStyle
                Case GraphicsFontStyle.Regular
                    Me.m_Italic.Pressed = False
                Case GraphicsFontStyle.Italic
                    Me.m_Italic.Pressed = True
            End Select

            ' The weight combo is filled through UIHelper and given the object's current weight.
            UIHelper.FillFontWeights(m_FontWeight, obj.FontWeight)

            Select Case obj.VerticalAlign
                Case GraphicsVerticalAlign.Top
                    SetVAlignToggle(m_Top)
                Case GraphicsVerticalAlign.Center
                    SetVAlignToggle(m_Middle)
                Case GraphicsVerticalAlign.Bottom
                    SetVAlignToggle(m_Bottom)
            End Select

            If (obj.WordWrapping = GraphicsWordWrapping.Wrap) Then
                Me.m_WordWrapping.Pressed = True
            Else
                Me.m_WordWrapping.Pressed = False
            End If

            If (obj.ReadingDirection = GraphicsReadingDirection.FlowDirectionRightToLeft) Then
                Me.m_RTL.Pressed = True
            Else
                Me.m_RTL.Pressed = False
            End If

            ' OR-ing the flag in leaves the value unchanged only when the flag is already set. For
            ' example, UpperCase combined with another bit, OR UpperCase, equals itself, so the
            ' button is pressed.
            If (obj.TextEffect = (obj.TextEffect Or GraphicsTextEffect.UpperCase)) Then
                Me.m_Uppercase.Pressed = True
            Else
                Me.m_Uppercase.Pressed = False
            End If

            ' Both buttons are cleared first, so an empty decoration list leaves them unpressed.
            ' The loop then presses each button whose location appears, and both can end up
            ' pressed.
            Me.m_Strikethrough.Pressed = False
            Me.m_Underline.Pressed = False
            Dim list As GraphicsPropertiesList = obj.TextDecorations
            For i As Integer = 0 To list.Count - 1
                Dim td As GraphicsTextDecoration = DirectCast(list(i), GraphicsTextDecoration)
                If (td.Location = GraphicsTextDecorationLocation.Strikethrough) Then
                    Me.m_Strikethrough.Pressed = True
                ElseIf (td.Location = GraphicsTextDecorationLocation.Underline) Then
                    Me.m_Underline.Pressed = True
                End If
            Next

            ' Auto-size exists only on TextObject; for other text objects the menu keeps its
            ' previous state.
            If (TypeOf obj Is TextObject) Then
                Dim textObj As TextObject = DirectCast(obj, TextObject)
                For Each mib As RibbonToggleButton In Me.m_AutoSize.Items
                    ' Tag holds the GraphicsAutoSize value stored when the menu was built, so the
                    ' item whose value matches the object's AutoSize is pressed.
                    If (mib.Tag = textObj.AutoSize) Then
                        mib.Pressed = True
                    Else
                        mib.Pressed = False
                    End If
                Next
            End If

            ' See http://msdn.microsoft.com/zh-cn/library/5260ytc4(v=vs.80).aspx
            ' LineSpacing 0 The spacing between lines is derived from the font.
            Dim lineSpacing As Single = obj.LineSpacing
            ' A spacing of 0 is shown as 1, which is 100 on the bar. A value such as 1.5 becomes
            ' 150. Values below 0 or above 2 leave the bar where it was, because they fall outside
            ' its 1 to 200 range.
            If (lineSpacing = 0) Then lineSpacing = 1
            If (lineSpacing >= 0 And lineSpacing <= 2) Then
                Me.m_LineHeightValue.Value = CInt(lineSpacing * 100)
            End If
        Else
            SetGroups(False)
        End If
        Me.EndUpdate()
    End Sub

    ''' <summary>
    ''' Family and stretch are taken from the one selected font and set together in a single undo
    ''' scope. They are the same pair that GetDisplayName turns back into the combo text in
    ''' UpdateTextUI.
    ''' </summary>
    Private Sub m_Font_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Font.TextChanged
        If Me.Updating Then
            Return
        End If
        Dim objText As TextObjectBase = Me.GetTextObject
        If (objText IsNot Nothing) Then
            Using us As IDisposable = CreateUndo("字体")
                Dim f As GraphicsFontBase = m_Font.GetSelectedFont()
                objText.FontFamily = f.FamilyName
                objText.FontStretch = f.Stretch
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Wires the given ribbon controls to this manager. Assigning the WithEvents fields attaches
    ''' their Handles methods. The final UpdateTextUI call brings the controls in line with the
    ''' current selection.
    ''' </summary>
    Public Sub New(ByVal dev As GraphicsDevice, ByVal f As UIFontComboBox, ByVal s As ComboBox, _
                   ByVal cmdI As RibbonToggleButton, ByVal cmdU As RibbonToggleButton, ByVal cmdST As RibbonToggleButton, _
                   ByVal cmdLeft As RibbonToggleButton, ByVal cmdCenter As RibbonToggleButton, ByVal cmdRight As RibbonToggleButton, _
                   ByVal cmdJustify As RibbonToggleButton, ByVal cmdTop As RibbonToggleButton, ByVal cmdMiddle As RibbonToggleButton, _
                   ByVal cmdBottom As RibbonToggleButton, ByVal cmdWordWrap As RibbonToggleButton, ByVal cmdUppercase As RibbonToggleButton, _
                   ByVal groups() As RibbonGroup, ByVal mnuTextAutoSize As RibbonMenu, ByVal rtl As RibbonToggleButton, _
                   ByVal cboFontWeight As RibbonComboBox, ByVal mnuTextLineHeight As RibbonMenu)


        ' m_Groups is inherited; SetGroups uses it to turn the text groups on or off.
        Me.m_Groups = groups
        ' 129 x 106 时候，这个清单长不起来
        m_FontList = New GraphicsFontDisplayList(dev, New GraphicsSize(250, 600))
        Me.m_Font = f
        ' The combo is initialised with the display list created just above, so the list must
        ' exist first.
        Me.m_Font.Init(m_FontList)
        Me.m_Size = s
        Me.m_FontWeight = cboFontWeight

        Me.m_Italic = cmdI
        Me.m_Underline = cmdU
        Me.m_Strikethrough = cmdST

        Me.m_Left = cmdLeft
        Me.m_Center = cmdCenter
        Me.m_Right = cmdRight
        Me.m_Justify = cmdJustify
        Me.m_RTL = rtl

        Me.m_Top = cmdTop
        Me.m_Middle = cmdMiddle
        Me.m_Bottom = cmdBottom

        ' The arrays capture the button references assigned above, so they must be built after
        ' those assignments.
        Me.m_HAlign = New RibbonToggleButton() {Me.m_Left, Me.m_Center, Me.m_Right, Me.m_Justify}
        Me.m_VAlign = New RibbonToggleButton() {Me.m_Top, Me.m_Middle, Me.m_Bottom}

        Me.m_WordWrapping = cmdWordWrap
        Me.m_Uppercase = cmdUppercase

        ' Fills the size list with 30 entries: 8 through 11 (4 entries), 12 through 28 in steps of
        ' 2 (9 entries), and 36 through 228 in steps of 12 (17 entries).
        s.Items.Clear()
        ' 初始化文字大小
        For i As Integer = 8 To 11
            s.Items.Add(i.ToString)
        Next
        For i As Integer = 12 To 28 Step 2
            s.Items.Add(i.ToString)
        Next
        For i As Integer = 36 To 228 Step 12
            s.Items.Add(i.ToString)
        Next

        ' The bar's range of 1 to 200 percent maps to line spacing from 0.01 to 2.0, which matches
        ' the 0 to 2 check in UpdateTextUI.
        Me.m_LineHeightHost = New UITrackBarControlHost
        Me.m_LineHeightValue = DirectCast(Me.m_LineHeightHost.Control, UITrackTextBar)
        Me.m_LineHeightValue.Label = "行距(%)"
        Me.m_LineHeightValue.Minimum = 1
        Me.m_LineHeightValue.Maximum = 200
        mnuTextLineHeight.Items.Add(Me.m_LineHeightHost)

        Me.m_AutoSize = mnuTextAutoSize
        Me.m_AutoSize.Items.Clear()
        ' Items are created at run time, so their handler is attached with AddHandler rather than
        ' Handles. A shared ToggleGroupName puts all the items in one toggle group.
        For Each v As GraphicsAutoSize In System.Enum.GetValues(GetType(GraphicsAutoSize))
            Dim mi As New RibbonToggleButton
            mi.Text = v.ToString
            mi.Tag = v
            mi.ToggleGroupName = "AutoSize"
            Me.m_AutoSize.Items.Add(mi)
            AddHandler mi.PressedChanged, AddressOf AutoSize_PressedChanged
        Next

        Me.UpdateTextUI()
    End Sub

    ''' <summary>
    ''' The handler runs for every item whose Pressed state changes. Only the item that became
    ''' pressed writes its Tag value, so the release of the previously pressed item in the group
    ''' changes nothing.
    ''' </summary>
    Private Sub AutoSize_PressedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.Updating Then
            Return
        End If

        Dim obj As TextObjectBase = GetTextObject()
        If obj IsNot Nothing Then
            Using us As IDisposable = CreateUndo("文本自动缩放")
                Dim ts As RibbonToggleButton = DirectCast(sender, RibbonToggleButton)
                If ts.Pressed = True Then
                    If TypeOf obj Is TextObject Then
                        DirectCast(obj, TextObject).AutoSize = CType(ts.Tag, GraphicsAutoSize)
                    End If
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Sets the style to Italic or Regular to match the button state.
    ''' </summary>
    Private Sub m_Italic_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Italic.PressedChanged
        If Me.Updating Then
            Return
        End If

        Dim obj As TextObjectBase = Me.GetTextObject
        If (obj IsNot Nothing) Then
            Using us As IDisposable = CreateUndo("斜体")
                If Me.m_Italic.Pressed Then
                    obj.FontStyle = GraphicsFontStyle.Italic
                Else
                    obj.FontStyle = GraphicsFontStyle.Regular
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Each alignment button passes its own enum value and itself to SetHAlign or SetVAlign.
    ''' </summary>
    Private Sub m_Justify_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Justify.PressedChanged
        If Me.Updating Then
            Return
        End If

        SetHAlign(GraphicsTextAlign.Justify, DirectCast(sender, RibbonToggleButton))
    End Sub

    Private Sub m_Right_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Right.PressedChanged
        If Me.Updating Then
            Return
        End If

        SetHAlign(GraphicsTextAlign.Right, DirectCast(sender, RibbonToggleButton))
    End Sub

    Private Sub m_Center_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Center.PressedChanged
        If Me.Updating Then
            Return
        End If

        SetHAlign(GraphicsTextAlign.Center, DirectCast(sender, RibbonToggleButton))
    End Sub

    Private Sub m_Left_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Left.PressedChanged
        If Me.Updating Then
            Return
        End If

        SetHAlign(GraphicsTextAlign.Left, DirectCast(sender, RibbonToggleButton))
    End Sub

    ''' <summary>
    ''' A single handler serves both Underline and Strikethrough. The location comes from which
    ''' button sent the event and defaults to Strikethrough. An undo record of the object is taken
    ''' before the list is touched.
    ''' </summary>
    Private Sub m_Underline_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Underline.PressedChanged, m_Strikethrough.PressedChanged
        If Me.Updating Then
            Return
        End If

        Dim obj As TextObjectBase = Me.GetTextObject
        If (obj IsNot Nothing) Then
            Me.AddUndo("文本效果", obj)

            Dim location As GraphicsTextDecorationLocation = GraphicsTextDecorationLocation.Strikethrough
            If (sender Is Me.m_Underline) Then
                location = GraphicsTextDecorationLocation.Underline
            End If

            Dim mi As RibbonToggleButton = DirectCast(sender, RibbonToggleButton)
            Dim list As GraphicsPropertiesList = obj.TextDecorations
            ' If a decoration at this location exists and the button is pressed, there is nothing
            ' to add. If the button is released, the first match is removed and the loop exits, so
            ' the list is not indexed after it has shrunk.
            For i As Integer = 0 To list.Count - 1
                Dim td As GraphicsTextDecoration = DirectCast(list(i), GraphicsTextDecoration)
                If (td.Location = location) Then
                    If (mi.Pressed = True) Then
                        Return
                    Else
                        list.Remove(td)
                        Exit For
                    End If
                End If
            Next

            ' This is reached when pressed with no existing match. For example, a list holding
            ' only Underline gains a Strikethrough entry, and the list then holds both.
            If (mi.Pressed = True) Then
                Dim td As New GraphicsTextDecoration
                td.Location = location
                list.Add(td)
            End If
        End If
    End Sub

    Private Sub m_Top_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Top.PressedChanged
        If Me.Updating Then
            Return
        End If

        SetVAlign(GraphicsVerticalAlign.Top, DirectCast(sender, RibbonToggleButton))
    End Sub

    Private Sub m_Bottom_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Bottom.PressedChanged
        If Me.Updating Then
            Return
        End If

        SetVAlign(GraphicsVerticalAlign.Bottom, DirectCast(sender, RibbonToggleButton))
    End Sub

    Private Sub m_Middle_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Middle.PressedChanged
        If Me.Updating Then
            Return
        End If

        ' The Middle button maps to GraphicsVerticalAlign.Center.
        SetVAlign(GraphicsVerticalAlign.Center, DirectCast(sender, RibbonToggleButton))
    End Sub

    ''' <summary>
    ''' The undo scope opens before the object is looked up; the button state picks right-to-left or
    ''' left-to-right.
    ''' </summary>
    Private Sub m_RTL_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_RTL.PressedChanged
        If Me.Updating Then
            Return
        End If

        Using us As IDisposable = CreateUndo("文本从右到左")
            If (m_RTL.Pressed) Then
                Dim obj As TextObjectBase = GetTextObject()
                If (obj IsNot Nothing) Then
                    obj.ReadingDirection = GraphicsReadingDirection.FlowDirectionRightToLeft
                End If
            Else
                Dim obj As TextObjectBase = GetTextObject()
                If (obj IsNot Nothing) Then
                    obj.ReadingDirection = GraphicsReadingDirection.FlowDirectionLeftToRight
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Pressed means Wrap and released means NoWrap.
    ''' </summary>
    Private Sub m_WordWrapping_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_WordWrapping.PressedChanged
        If Me.Updating Then
            Return
        End If

        Using us As IDisposable = CreateUndo("文本自动换行")
            If (Me.m_WordWrapping.Pressed) Then
                Dim obj As TextObjectBase = GetTextObject()
                If (obj IsNot Nothing) Then
                    obj.WordWrapping = GraphicsWordWrapping.Wrap
                End If
            Else
                Dim obj As TextObjectBase = GetTextObject()
                If (obj IsNot Nothing) Then
                    obj.WordWrapping = GraphicsWordWrapping.NoWrap
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Only the UpperCase bit changes. OR sets it and AND NOT clears it, so other effect bits
    ''' survive. For example, UpperCase plus another bit becomes just that other bit once cleared.
    ''' </summary>
    Private Sub m_Uppercase_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Uppercase.PressedChanged
        If Me.Updating Then
            Return
        End If

        Using us As IDisposable = CreateUndo("文本大写")
            If (m_Uppercase.Pressed) Then
                Dim obj As TextObjectBase = GetTextObject()
                If (obj IsNot Nothing) Then
                    obj.TextEffect = obj.TextEffect Or GraphicsTextEffect.UpperCase
                End If
            Else
                Dim obj As TextObjectBase = GetTextObject()
                If (obj IsNot Nothing) Then
                    obj.TextEffect = obj.TextEffect And (Not GraphicsTextEffect.UpperCase)
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Release events are ignored, so the write happens only for the button that became pressed.
    ''' SetHAlignToggle then releases the others, and their handlers return at this same check.
    ''' </summary>
    Private Sub SetHAlign(ByVal a As GraphicsTextAlign, ByVal b As RibbonToggleButton)
        If (Not b.Pressed) Then
            Return
        End If

        Dim obj As TextObjectBase = GetTextObject()
        If obj IsNot Nothing Then
            Using us As IDisposable = CreateUndo("文本水平对齐")
                obj.TextAlign = a
            End Using

            SetHAlignToggle(b)
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as SetHAlign, but for vertical alignment and the m_VAlign buttons.
    ''' </summary>
    Private Sub SetVAlign(ByVal a As GraphicsVerticalAlign, ByVal b As RibbonToggleButton)
        If (Not b.Pressed) Then
            Return
        End If

        Dim obj As TextObjectBase = GetTextObject()
        If obj IsNot Nothing Then
            Using us As IDisposable = CreateUndo("文本垂直对齐")
                obj.VerticalAlign = a
            End Using

            SetVAlignToggle(b)
        End If
    End Sub

    ''' <summary>
    ''' Presses the given button and releases the others. It writes Pressed only when the state
    ''' differs, so buttons already correct are left untouched.
    ''' </summary>
    Private Sub SetVAlignToggle(ByVal enabled As RibbonToggleButton)
        For Each b As RibbonToggleButton In Me.m_VAlign
            If (b Is enabled) Then
                If (Not b.Pressed) Then
                    b.Pressed = True
                End If
            Else
                If (b.Pressed) Then
                    b.Pressed = False
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Horizontal counterpart of SetVAlignToggle, driven by m_HAlign.
    ''' </summary>
    Private Sub SetHAlignToggle(ByVal enabled As RibbonToggleButton)
        For Each b As RibbonToggleButton In Me.m_HAlign
            If (b Is enabled) Then
                If (Not b.Pressed) Then
                    b.Pressed = True
                End If
            Else
                If (b.Pressed) Then
                    b.Pressed = False
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Releases the font display list once and clears the field, so a repeated call skips it, then
    ''' lets the base class clean up.
    ''' </summary>
    Protected Overrides Sub DisposeInternal()
        If (Me.m_FontList IsNot Nothing) Then
            Me.m_FontList.Dispose()
            Me.m_FontList = Nothing
        End If

        MyBase.DisposeInternal()
    End Sub

    ''' <summary>
    ''' Reacts to a committed choice. The current weight is passed to UIHelper.GetEnumFromCombo
    ''' alongside the combo, and the result is cast back to GraphicsFontWeight.
    ''' </summary>
    Private Sub m_FontWeight_ChangeCommitted(sender As System.Object, e As System.EventArgs) Handles m_FontWeight.ChangeCommitted
        If Me.Updating Then
            Return
        End If

        Dim obj As TextObjectBase = GetTextObject()
        If obj Is Nothing Then
            Return
        End If

        Using us As IDisposable = CreateUndo("FontWeight")
            obj.FontWeight = CType(UIHelper.GetEnumFromCombo(m_FontWeight, obj.FontWeight), GraphicsFontWeight)
        End Using
    End Sub

    ''' <summary>
    ''' Converts percent to a factor: 150 becomes 1.5. The write has no undo scope of its own; the
    ''' undo is recorded once by the BeginChange handler below.
    ''' </summary>
    Private Sub m_LineHeightValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_LineHeightValue.ValueChanged
        If Me.Updating Then
            Return
        End If

        Dim obj As TextObjectBase = GetTextObject()
        If obj IsNot Nothing Then
            obj.LineSpacing = m_LineHeightValue.Value / 100
        End If
    End Sub

    ''' <summary>
    ''' Records the line-spacing undo once when the bar starts changing, before the ValueChanged
    ''' writes. This handler has no Updating check.
    ''' </summary>
    Private Sub m_LineHeightValue_BeginChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_LineHeightValue.BeginChange
        AddUndo("行距")
    End Sub
End Class
