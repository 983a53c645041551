' A labelled number box whose value changes either by dragging the mouse sideways while the box is
' read-only or by typing after a double-click makes it editable. Mouse down in read-only mode
' starts a drag and raises BeginChange. Each mouse move then adds the horizontal pixel distance to
' Value, which clamps to Minimum..Maximum, and raises ValueChanged. Enter or losing focus returns
' the box to read-only, and UpdateCaret hides or shows the caret and swaps the cursor to match.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Public Class UIDragNumberBox

    Public Shared Function HideCaret(ByVal hWnd As IntPtr) As Boolean
        Return User32.HideCaret(hWnd)
    End Function

    Public Shared Function ShowCaret(ByVal hWnd As IntPtr) As Boolean
        Return User32.ShowCaret(hWnd)
    End Function

    Private m_Dragging As Boolean
    Private m_LastPoint As Point
    Private m_Maximum As Single = 10000
    Private m_Minimum As Single = -10000
    ''' <summary>
    ''' True only while the Value setter writes the text, so TextChanged does not report that write
    ''' as a user change.
    ''' </summary>
    Private m_Updating As Boolean
    ''' <summary>
    ''' Lets UpdateCaret call HideCaret or ShowCaret only when the state really changes, because
    ''' Win32 caret hiding is cumulative and each hide needs a matching show.
    ''' </summary>
    Private m_CaretVisible As Boolean = True

    Public Event ValueChanged(sender As Object, e As EventArgs)
    Public Event BeginChange(sender As Object, e As EventArgs)

    Public Sub New()

        Call InitializeComponent()
        txtValue.Cursor = Cursors.SizeWE

    End Sub

    <Browsable(False)> _
    Public Property Minimum As Single
        Set(value As Single)
            m_Minimum = value
        End Set
        Get
            Return m_Minimum
        End Get
    End Property

    <Browsable(False)> _
    Public Property Maximum As Single
        Set(value As Single)
            m_Maximum = value
        End Set
        Get
            Return m_Maximum
        End Get
    End Property

    Protected Sub OnBeginChange()
        RaiseEvent BeginChange(Me, EventArgs.Empty)
    End Sub

    Protected Sub OnValueChanged()
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub txtValue_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtValue.MouseDown

        ' Drags start only in read-only mode, so in edit mode the mouse selects text as usual.
        If txtValue.ReadOnly Then
            m_Dragging = True
            m_LastPoint = e.Location
            Call OnBeginChange()
        End If

    End Sub

    Public Overrides Property Text() As String
        Get
            Return lblTitle.Text
        End Get
        Set(value As String)
            lblTitle.Text = value
        End Set
    End Property

    ReadOnly Property IsValueValid As Boolean
        Get
            Dim parsed As Single = 0
            ' Empty or non-numeric text gives False.
            Return Single.TryParse(txtValue.Text, parsed)

        End Get
    End Property

    Public Property Value As Single
        Get

            Dim result As Single = 0
            ' Unparsable or empty text makes TryParse leave result at 0, so the getter returns 0.
            Single.TryParse(txtValue.Text, result)
            Return result

        End Get
        Set(ByVal value As Single)

            ' With the default range, setting 12000 stores "10000". Maximum is applied last, so it
            ' wins if Minimum is set above it.
            If m_Minimum > value Then
                value = m_Minimum
            End If

            If m_Maximum < value Then
                value = m_Maximum
            End If

            m_Updating = True
            'Must set m_Updating BEFORE changing the textbox, because textbox changed event -should- fire.
            txtValue.Text = value.ToString
            m_Updating = False

        End Set
    End Property

    Private Sub txtValue_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtValue.MouseMove

        If m_Dragging Then
            ' For example, a last X of 40, a current X of 47 and a Value of 3 give a new Value of
            ' 10. ValueChanged is raised here because the setter suppresses the TextChanged path.
            Dim deltaX As Integer = e.X - m_LastPoint.X
            Value += deltaX
            Call OnValueChanged()
            ' Storing this point makes the next delta relative to this move rather than to the
            ' original press.
            m_LastPoint = e.Location
        End If

    End Sub

    Private Sub txtValue_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtValue.MouseUp
        m_Dragging = False
    End Sub

    Private Sub txtValue_DoubleClick(sender As Object, e As System.EventArgs) Handles txtValue.DoubleClick

        ' Double-click toggles between drag mode and typing. Only the switch into typing raises
        ' BeginChange.
        txtValue.ReadOnly = Not txtValue.ReadOnly

        If Not txtValue.ReadOnly Then
            OnBeginChange()
        End If

        UpdateCaret()

    End Sub

    Private Sub txtValue_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtValue.KeyDown

        If e.KeyCode = Keys.Enter Then
            txtValue.ReadOnly = True
            ' Stops Enter from reaching the text box as a key press once editing is committed.
            e.SuppressKeyPress = True
            UpdateCaret()
        End If

    End Sub

    Private Sub DoResize()
        ' Keeps the value box filling the width to the right of the label after any resize or
        ' label text change.
        txtValue.Left = lblTitle.Right
        txtValue.Width = Me.Width - lblTitle.Width
    End Sub

    Private Sub UIDragNumberBox_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        DoResize()
    End Sub

    Private Sub lblTitle_TextChanged(sender As Object, e As System.EventArgs) Handles lblTitle.TextChanged
        DoResize()
    End Sub

    Private Sub lblTitle_Resize(sender As Object, e As System.EventArgs) Handles lblTitle.Resize
        DoResize()
    End Sub

    Private Sub txtValue_TextChanged(sender As Object, e As System.EventArgs) Handles txtValue.TextChanged
        If Not m_Updating Then
            ' In edit mode, each keystroke that changes the text raises ValueChanged.
            OnValueChanged()
        End If
    End Sub

    Private Sub txtValue_LostFocus(sender As Object, e As System.EventArgs) Handles txtValue.LostFocus
        txtValue.ReadOnly = True
        UpdateCaret()
    End Sub

    Private Sub txtValue_GotFocus(sender As Object, e As System.EventArgs) Handles txtValue.GotFocus
        ' The box gets a new, visible caret with the focus.
        m_CaretVisible = True
        UpdateCaret()
    End Sub

    Private Sub UpdateCaret()
        ' Drag mode hides the caret and shows a left-right cursor. Edit mode restores the caret
        ' with an I-beam cursor.
        If txtValue.ReadOnly Then
            If m_CaretVisible Then
                HideCaret(txtValue.Handle)
                txtValue.Cursor = Cursors.SizeWE
                m_CaretVisible = False
            End If
        Else
            If Not m_CaretVisible Then
                ShowCaret(txtValue.Handle)
                txtValue.Cursor = Cursors.IBeam
                m_CaretVisible = True
            End If
        End If
    End Sub

End Class

''' <summary>
''' Wraps a new UIDragNumberBox so it can be placed on a C1 ribbon.
''' </summary>
Public Class UIDragNumberBoxHost : Inherits C1.Win.C1Ribbon.RibbonControlHost
    Sub New()
        MyBase.New(New GTDesigner.UIDragNumberBox())
    End Sub
End Class
