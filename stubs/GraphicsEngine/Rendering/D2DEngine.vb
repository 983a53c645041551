' Stand-in for the graphics engine's Direct2D back end (D2DEngine): the factory, the window that draws into a
' control (by handle) with GDI+, colour and surface helpers, and the bitmap file pickers.
Imports GraphicsEngine

Namespace D2DEngine

    Public Class D2DFactory
        Inherits GraphicsFactory

        Public Sub New(ByVal frameRate As GraphicsRational)
            MyBase.New(frameRate)
        End Sub
    End Class

    ''' <summary>Shows frames in the control with the given handle.</summary>
    Public Class HwndWindow
        Inherits GraphicsWindow

        Private ReadOnly m_Control As Control
        Private m_ClientSize As Size

        Public Sub New(ByVal hwnd As IntPtr)
            m_Control = Control.FromHandle(hwnd)
            If m_Control Is Nothing Then Throw New GraphicsException("No control for window handle " & hwnd.ToString())
            UpdateClientSize()
        End Sub

        ''' <summary>Takes the control's client size again (after it was resized).</summary>
        Public Sub UpdateClientSize()
            m_ClientSize = m_Control.ClientSize
            RequestRedraw()
        End Sub

        Friend Overrides Sub RequestRedraw()
            If m_Control.IsDisposed Then Exit Sub
            If m_Control.InvokeRequired Then
                m_Control.BeginInvoke(New Action(AddressOf m_Control.Invalidate))
            Else
                m_Control.Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' The frame fills the largest 16:9 box centred in the control, times the zoom, moved by the pan (in
        ''' document pixels); the rest of the control is dark grey.
        ''' </summary>
        Friend Overrides Sub Present(ByVal frame As Bitmap, ByVal panZoom As GraphicsVector)
            Dim cw As Integer = m_ClientSize.Width, ch As Integer = m_ClientSize.Height
            If cw <= 1 OrElse ch <= 1 OrElse m_Control.IsDisposed Then Exit Sub
            Dim z As Single = If(panZoom.Z > 0, panZoom.Z, 1)
            Dim boxWidth As Single, boxHeight As Single
            If cw / CSng(ch) >= 16 / 9.0F Then
                boxHeight = ch : boxWidth = ch / 9.0F * 16
            Else
                boxWidth = cw : boxHeight = cw / 16.0F * 9
            End If
            boxWidth *= z : boxHeight *= z
            Dim sx As Single = (boxWidth - 1) / Math.Max(1, frame.Width - 1)
            Dim sy As Single = (boxHeight - 1) / Math.Max(1, frame.Height - 1)
            Dim ox As Single = (cw - boxWidth) / 2 - panZoom.X * sx
            Dim oy As Single = (ch - boxHeight) / 2 - panZoom.Y * sy
            Using buffer As New Bitmap(cw, ch)
                Using g As Graphics = Graphics.FromImage(buffer)
                    g.Clear(Color.FromArgb(40, 40, 40))
                    g.InterpolationMode = Drawing2D.InterpolationMode.Bilinear
                    g.DrawImage(frame, ox, oy, frame.Width * sx, frame.Height * sy)
                End Using
                Using g As Graphics = m_Control.CreateGraphics()
                    g.DrawImageUnscaled(buffer, 0, 0)
                End Using
            End Using
        End Sub
    End Class

    ''' <summary>A Direct3D 9 swap chain target; not available in this engine, so it shows nothing.</summary>
    Public Class D3D9SwapChainDestination
        Inherits GraphicsWindow

        Friend Overrides Sub Present(ByVal frame As Bitmap, ByVal panZoom As GraphicsVector)
        End Sub

        Friend Overrides Sub RequestRedraw()
        End Sub
    End Class

    Public NotInheritable Class GDIHelper
        Public Shared Function ToColor(ByVal c As ColorF) As Color
            Return GraphicsRenderer.ToColor(c, 1)
        End Function

        Public Shared Function FromColor(ByVal c As Color) As ColorF
            Return New ColorF(c.R / 255.0F, c.G / 255.0F, c.B / 255.0F, c.A / 255.0F)
        End Function

        ''' <summary>Copies the surface's pixels into dst with their top-left corner at the point.</summary>
        Public Shared Sub ToBitmap(ByVal src As GraphicsSurface, ByVal dst As Bitmap, ByVal at As Point)
            If src Is Nothing Then Throw New ArgumentNullException(NameOf(src))
            Using g As Graphics = Graphics.FromImage(dst)
                g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                ' Drawn into a rectangle: Mono's DrawImageUnscaled with SourceCopy clears the rest of dst.
                g.DrawImage(src.Bitmap, New Rectangle(at, src.Bitmap.Size), 0, 0, src.Bitmap.Width, src.Bitmap.Height, GraphicsUnit.Pixel)
            End Using
        End Sub
    End Class

    ''' <summary>Picking picture files for images and bitmap brushes.</summary>
    Public NotInheritable Class UIGraphicsHelper
        Private Const FILTER As String = "图片 (*.png;*.jpg;*.jpeg;*.bmp;*.gif;*.tif;*.tiff)|*.png;*.jpg;*.jpeg;*.bmp;*.gif;*.tif;*.tiff|所有文件 (*.*)|*.*"

        ''' <summary>Asks for a picture file, starting at current; the chosen path, or "" when cancelled.</summary>
        Public Shared Function BrowseBitmap(ByVal current As String) As String
            Using dlg As New OpenFileDialog
                dlg.Filter = FILTER
                dlg.CheckFileExists = True
                If Not String.IsNullOrEmpty(current) Then
                    Try
                        dlg.InitialDirectory = IO.Path.GetDirectoryName(current)
                        dlg.FileName = IO.Path.GetFileName(current)
                    Catch
                    End Try
                End If
                If dlg.ShowDialog() = DialogResult.OK Then Return dlg.FileName
            End Using
            Return ""
        End Function

        ''' <summary>Asks for a picture file and puts it into bitmap; True when one was chosen.</summary>
        Public Shared Function BrowseBitmap(ByVal composition As GraphicsCompositionBase, ByVal bitmap As GraphicsBitmap) As Boolean
            Dim path As String = BrowseBitmap(GetBitmapSource(bitmap))
            If String.IsNullOrEmpty(path) Then Return False
            SetBitmapSource(composition, bitmap, path)
            Return True
        End Function

        Public Shared Function GetBitmapSource(ByVal bitmap As GraphicsBitmap) As String
            If bitmap Is Nothing Then Return ""
            Return bitmap.Source
        End Function

        Public Shared Sub SetBitmapSource(ByVal composition As GraphicsCompositionBase, ByVal bitmap As GraphicsBitmap, ByVal path As String)
            If bitmap IsNot Nothing Then bitmap.Source = path
        End Sub
    End Class

End Namespace
