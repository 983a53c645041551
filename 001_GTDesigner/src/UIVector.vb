' An editor for a GraphicsVector that shows X, Y and Z in three text boxes, each with its own
' caption. Setting Vector fills the boxes while change handling is switched off. After that, each
' edit that parses is written into one part of the stored vector, and VectorChanged is raised.
Imports System.Drawing
Imports System.Windows.Forms
Imports GraphicsEngine

Public Class UIVector
    Private m_Vector As GraphicsVector
    ''' <summary>
    ''' True only while the Vector setter fills the boxes, so that their TextChanged events are
    ''' ignored and do not write back or raise VectorChanged.
    ''' </summary>
    Private m_Updating As Boolean = False

#Region "Properties"

  Public Property Label() As String
    Get
      Return lblName.Text
    End Get
    Set(ByVal value As String)
      lblName.Text = value
    End Set
  End Property
  Public Property TextX() As String
    Get
      Return lblX.Text
    End Get
    Set(ByVal value As String)
      lblX.Text = value
    End Set
  End Property
  Public Property TextY() As String
    Get
      Return lblY.Text
    End Get
    Set(ByVal value As String)
      lblY.Text = value
    End Set
  End Property
    Public Property TextZ() As String
        Get
            Return lblZ.Text
        End Get
        Set(ByVal value As String)
            lblZ.Text = value
        End Set
    End Property

  Public Property Vector() As GraphicsVector
    Get
      Return m_Vector
    End Get
    Set(ByVal value As GraphicsVector)
      m_Vector = value
      m_Updating = True
      txtX.Text = m_Vector.X.ToString
      txtY.Text = m_Vector.Y.ToString
      txtZ.Text = m_Vector.Z.ToString
      m_Updating = False
    End Set
  End Property
#End Region

#Region "Events"
  Public Event VectorChanged(ByVal sender As Object, ByVal e As EventArgs)

  Protected Overridable Sub OnVectorChanged()
    RaiseEvent VectorChanged(Me, EventArgs.Empty)
  End Sub

  Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtX.TextChanged, txtY.TextChanged, txtZ.TextChanged
    If m_Updating Then Return
    Dim txt As TextBox = sender
    Dim f As Single = 0.0F
    ' Parsing uses the current culture. Text that fails, such as an empty box or "abc", turns the
    ' box red and leaves the vector and the event untouched.
    If Single.TryParse(txt.Text, f) Then
      txt.ForeColor = SystemColors.ControlText
      ' Comparing references maps the box that sent the event to the part of the vector it edits.
      If ReferenceEquals(txt, txtX) Then
        m_Vector.X = f
      ElseIf ReferenceEquals(txt, txtY) Then
        m_Vector.Y = f
      ElseIf ReferenceEquals(txt, txtZ) Then
        m_Vector.Z = f
      End If
      OnVectorChanged()
    Else
      txt.ForeColor = Color.Red
    End If
  End Sub

#End Region

End Class
