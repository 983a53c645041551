' Stand-in for the graphics engine (GraphicsEngine): rendering with GDI+. Objects are drawn plainly - each
' visible object's shape, text, picture or QR pattern in its brush, with its stroke, rotation, opacity, mask, crop and
' effects - into the canvas, snapshots, thumbnails and previews. The renderer also counts frames per second.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports GraphicsEngine.GraphicsEffects

Namespace GraphicsEngine

    Public Class GraphicsRenderer
        Private ReadOnly m_Watch As Stopwatch = Stopwatch.StartNew()
        Private m_Frames As Integer
        Private m_FPS As Integer

        ''' <summary>Frames drawn over the last full second.</summary>
        Public ReadOnly Property FPS As Integer
            Get
                UpdateFPS()
                Return m_FPS
            End Get
        End Property

        Friend Sub FrameRendered()
            m_Frames += 1
            UpdateFPS()
        End Sub

        Private Sub UpdateFPS()
            Dim ms As Long = m_Watch.ElapsedMilliseconds
            If ms < 1000 Then Exit Sub
            m_FPS = CInt(m_Frames * 1000L \ ms)
            m_Frames = 0
            m_Watch.Restart()
        End Sub

        Public Shared Function ToColor(ByVal c As ColorF, ByVal alpha As Single) As Color
            Dim f = Function(v As Single) CInt(Math.Round(Math.Max(0, Math.Min(1, v)) * 255))
            Return Color.FromArgb(f(c.A * alpha), f(c.R), f(c.G), f(c.B))
        End Function

        Private Shared Sub Prepare(ByVal g As Graphics)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.TextRenderingHint = TextRenderingHint.AntiAlias
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
        End Sub

        Public Shared Sub RenderComposition(ByVal g As Graphics, ByVal c As GraphicsCompositionRenderBase, ByVal alpha As Single)
            For Each o In c.Objects
                RenderObject(g, o, alpha)
            Next
        End Sub

        ''' <summary>Draws a visible object with its rotation, flips/skew, crop, shadows and reflections.</summary>
        Public Shared Sub RenderObject(ByVal g As Graphics, ByVal o As GraphicsObject, ByVal alpha As Single)
            If Not o.Visible Then Exit Sub
            Dim r As RectangleF = o.GetBounds().ToRectangleF()
            Dim a As Single = alpha * Math.Max(0, Math.Min(1, o.Opacity))
            If r.Width < 1 OrElse r.Height < 1 OrElse a <= 0 Then Exit Sub
            Dim state = g.Save()
            Try
                GraphicsEffectRenderer.ClipToMask(g, o)
                Dim rot As Single = o.Transform.Rotate.Z
                If rot <> 0 Then
                    g.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    g.RotateTransform(GraphicsHelper.RadiansToDegrees(rot))
                    g.TranslateTransform(-(r.X + r.Width / 2), -(r.Y + r.Height / 2))
                End If
                GraphicsEffectRenderer.ApplyTransform(g, o, r)
                Dim cr As GraphicsRange = o.Crop.Range
                If cr <> New GraphicsRange(0, 1, 0, 1) Then
                    GraphicsEffectRenderer.ClipTo(g, New RectangleF(r.X + r.Width * cr.X0, r.Y + r.Height * cr.Y0, r.Width * (cr.X1 - cr.X0), r.Height * (cr.Y1 - cr.Y0)))
                End If
                Dim draw As Action(Of Graphics, Single, Nullable(Of Color)) = Sub(target, alphaScale, tint) GraphicsEffectRenderer.DrawFlipped(target, o, r, Sub(flipped) DrawContent(flipped, o, r, a * alphaScale, tint))
                GraphicsEffectRenderer.DrawShadows(g, o, r, draw)
                draw(g, 1, Nothing)
                GraphicsEffectRenderer.DrawReflections(g, o, r, draw)
            Catch ex As Exception
                GraphicsLogging.WriteError(ex, "Render " & o.Name)
            Finally
                g.Restore(state)
            End Try
        End Sub

        ''' <summary>The object itself; a tint draws it all in one colour (shadows).</summary>
        Private Shared Sub DrawContent(ByVal g As Graphics, ByVal o As GraphicsObject, ByVal r As RectangleF, ByVal alpha As Single, ByVal tint As Nullable(Of Color))
            If TypeOf o Is LayerObject Then
                If tint.HasValue Then Exit Sub
                Dim state = g.Save()
                GraphicsEffectRenderer.ClipTo(g, r)
                g.TranslateTransform(r.X, r.Y)
                RenderComposition(g, DirectCast(o, LayerObject).Composition, alpha)
                g.Restore(state)
            ElseIf TypeOf o Is ImageObject Then
                DrawImage(g, DirectCast(o, ImageObject), r, alpha, tint)
            ElseIf TypeOf o Is TextObjectBase Then
                DrawText(g, DirectCast(o, TextObjectBase), r, alpha, tint)
            ElseIf TypeOf o Is QRObject Then
                DrawQR(g, DirectCast(o, QRObject), r, alpha, tint)
            ElseIf TypeOf o Is BrushObjectBase Then
                Using path As GraphicsPath = ShapePath(o, r)
                    Using br As Brush = MakeBrush(DirectCast(o, BrushObjectBase).Fill, r, alpha, tint)
                        If br IsNot Nothing Then g.FillPath(br, path)
                    End Using
                    If TypeOf o Is StrokeObjectBase Then DrawStroke(g, DirectCast(o, StrokeObjectBase), path, r, alpha, tint)
                End Using
            End If
        End Sub

        Private Shared Sub DrawStroke(ByVal g As Graphics, ByVal s As StrokeObjectBase, ByVal path As GraphicsPath, ByVal r As RectangleF, ByVal alpha As Single, ByVal tint As Nullable(Of Color))
            If s.StrokeThickness <= 0 Then Exit Sub
            Using br As Brush = MakeBrush(s.StrokeBrush, r, alpha, tint)
                If br Is Nothing Then Exit Sub
                Using p As New Pen(br, s.StrokeThickness)
                    p.DashStyle = CType([Enum].Parse(GetType(DashStyle), s.StrokeStyle.DashStyle.ToString()), DashStyle)
                    g.DrawPath(p, path)
                End Using
            End Using
        End Sub

        ''' <summary>The outline of a shape object within r.</summary>
        Friend Shared Function ShapePath(ByVal o As GraphicsObject, ByVal r As RectangleF) As GraphicsPath
            Dim p As New GraphicsPath
            If TypeOf o Is EllipseObject Then
                p.AddEllipse(r)
            ElseIf TypeOf o Is TriangleObject Then
                p.AddPolygon(New PointF() {New PointF(r.X + r.Width / 2, r.Y), New PointF(r.Right, r.Bottom), New PointF(r.X, r.Bottom)})
            ElseIf TypeOf o Is RightTriangleObject Then
                p.AddPolygon(New PointF() {New PointF(r.X, r.Y), New PointF(r.Right, r.Bottom), New PointF(r.X, r.Bottom)})
            ElseIf TypeOf o Is RectangleObject Then
                Dim ro = DirectCast(o, RectangleObject)
                Dim rx As Single = Math.Min(ro.RadiusX, r.Width / 2), ry As Single = Math.Min(ro.RadiusY, r.Height / 2)
                If rx <= 0 OrElse ry <= 0 Then
                    p.AddRectangle(r)
                ElseIf ro.CornerStyle = GraphicsCornerStyle.Round Then
                    p.AddArc(r.X, r.Y, rx * 2, ry * 2, 180, 90)
                    p.AddArc(r.Right - rx * 2, r.Y, rx * 2, ry * 2, 270, 90)
                    p.AddArc(r.Right - rx * 2, r.Bottom - ry * 2, rx * 2, ry * 2, 0, 90)
                    p.AddArc(r.X, r.Bottom - ry * 2, rx * 2, ry * 2, 90, 90)
                    p.CloseFigure()
                Else
                    p.AddPolygon(New PointF() {New PointF(r.X + rx, r.Y), New PointF(r.Right - rx, r.Y), New PointF(r.Right, r.Y + ry), New PointF(r.Right, r.Bottom - ry),
                                               New PointF(r.Right - rx, r.Bottom), New PointF(r.X + rx, r.Bottom), New PointF(r.X, r.Bottom - ry), New PointF(r.X, r.Y + ry)})
                End If
            Else
                p.AddRectangle(r)
            End If
            Return p
        End Function

        ''' <summary>A GDI+ brush for a brush over r; Nothing for none (or a bitmap that cannot be read).</summary>
        Friend Shared Function MakeBrush(ByVal b As GraphicsBrush, ByVal r As RectangleF, ByVal alpha As Single, ByVal tint As Nullable(Of Color)) As Brush
            If tint.HasValue Then Return New SolidBrush(Color.FromArgb(CInt(tint.Value.A * Math.Max(0, Math.Min(1, alpha))), tint.Value))
            Select Case b.Type
                Case GraphicsBrushType.Color
                    Return New SolidBrush(ToColor(b.Color, alpha))
                Case GraphicsBrushType.LinearGradient, GraphicsBrushType.RadialGradient
                    Dim stops As New List(Of GraphicsGradientStop)
                    For Each s In b.Stops
                        If TypeOf s Is GraphicsGradientStop Then stops.Add(DirectCast(s, GraphicsGradientStop))
                    Next
                    If stops.Count = 0 Then Return New SolidBrush(ToColor(b.Color, alpha))
                    stops.Sort(Function(x, y) x.Position.CompareTo(y.Position))
                    Dim colors As New List(Of Color), positions As New List(Of Single)
                    If stops(0).Position > 0 Then colors.Add(ToColor(stops(0).Color, alpha)) : positions.Add(0)
                    For Each s In stops
                        colors.Add(ToColor(s.Color, alpha))
                        positions.Add(Math.Max(0, Math.Min(1, s.Position)))
                    Next
                    If positions(positions.Count - 1) < 1 Then colors.Add(colors(colors.Count - 1)) : positions.Add(1)
                    Dim blend As New ColorBlend(colors.Count)
                    If b.Type = GraphicsBrushType.LinearGradient Then
                        Dim lg As New LinearGradientBrush(RectangleF.Inflate(r, 1, 1), colors(0), colors(colors.Count - 1), b.GradientAngle)
                        blend.Colors = colors.ToArray()
                        blend.Positions = positions.ToArray()
                        lg.InterpolationColors = blend
                        Return lg
                    End If
                    Dim path As New GraphicsPath
                    path.AddEllipse(r)
                    Dim pg As New PathGradientBrush(path)
                    ' A path gradient runs from the edge (0) to the centre (1).
                    colors.Reverse()
                    positions.Reverse()
                    blend.Colors = colors.ToArray()
                    blend.Positions = positions.ConvertAll(Function(p) 1 - p).ToArray()
                    pg.InterpolationColors = blend
                    Return pg
                Case GraphicsBrushType.Bitmap
                    Dim img As Image = b.Bitmap.GetImage()
                    If img Is Nothing Then Return Nothing
                    Dim tb As TextureBrush
                    Using ia As ImageAttributes = AlphaAttributes(alpha)
                        tb = New TextureBrush(img, New Rectangle(0, 0, img.Width, img.Height), ia)
                    End Using
                    tb.WrapMode = If(b.WrapX = GraphicsWrap.Clamp AndAlso b.WrapY = GraphicsWrap.Clamp, WrapMode.Clamp,
                                     If(b.WrapX = GraphicsWrap.Repeat, WrapMode.Tile, WrapMode.TileFlipXY))
                    Dim sx As Single = 1, sy As Single = 1
                    Select Case b.BitmapSizeMode
                        Case GraphicsSizeMode.Stretch
                            sx = r.Width / img.Width : sy = r.Height / img.Height
                        Case GraphicsSizeMode.Uniform
                            sx = Math.Min(r.Width / img.Width, r.Height / img.Height) : sy = sx
                        Case GraphicsSizeMode.UniformToFill
                            sx = Math.Max(r.Width / img.Width, r.Height / img.Height) : sy = sx
                    End Select
                    tb.TranslateTransform(r.X, r.Y)
                    tb.ScaleTransform(sx * b.BitmapScale.X, sy * b.BitmapScale.Y)
                    Return tb
            End Select
            Return Nothing
        End Function

        Private Shared Function AlphaAttributes(ByVal alpha As Single) As ImageAttributes
            Dim ia As New ImageAttributes
            Dim m As New ColorMatrix()
            m.Matrix33 = Math.Max(0, Math.Min(1, alpha))
            ia.SetColorMatrix(m)
            Return ia
        End Function

        Private Shared Sub DrawText(ByVal g As Graphics, ByVal t As TextObjectBase, ByVal r As RectangleF, ByVal alpha As Single, ByVal tint As Nullable(Of Color))
            Dim text As String = t.GetDisplayText()
            If text = "" Then Exit Sub
            Dim style As FontStyle = FontStyle.Regular
            If t.FontWeight >= GraphicsFontWeight.SemiBold Then style = style Or FontStyle.Bold
            If t.FontStyle <> GraphicsFontStyle.Regular Then style = style Or FontStyle.Italic
            If t.HasDecoration(GraphicsTextDecorationLocation.Underline) Then style = style Or FontStyle.Underline
            If t.HasDecoration(GraphicsTextDecorationLocation.Strikethrough) Then style = style Or FontStyle.Strikeout
            Using sf As New StringFormat
                Select Case t.TextAlign
                    Case GraphicsTextAlign.Center : sf.Alignment = StringAlignment.Center
                    Case GraphicsTextAlign.Right : sf.Alignment = StringAlignment.Far
                    Case Else : sf.Alignment = StringAlignment.Near
                End Select
                Select Case t.VerticalAlign
                    Case GraphicsVerticalAlign.Center : sf.LineAlignment = StringAlignment.Center
                    Case GraphicsVerticalAlign.Bottom : sf.LineAlignment = StringAlignment.Far
                    Case Else : sf.LineAlignment = StringAlignment.Near
                End Select
                If t.WordWrapping = GraphicsWordWrapping.NoWrap Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
                If t.ReadingDirection = GraphicsReadingDirection.FlowDirectionRightToLeft Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionRightToLeft
                Dim size As Single = Math.Max(1, t.FontSize)
                Dim f As Font = MakeFont(t.FontFamily, size, style)
                If TypeOf t Is TextObject AndAlso DirectCast(t, TextObject).AutoSize <> GraphicsAutoSize.None Then
                    ' Shrink (and for Fit also grow) the font until the text fills the box.
                    Dim m As SizeF = g.MeasureString(text, f, If(t.WordWrapping = GraphicsWordWrapping.Wrap, CInt(r.Width), Integer.MaxValue), sf)
                    Dim k As Single = Math.Min(r.Width / Math.Max(1, m.Width), r.Height / Math.Max(1, m.Height))
                    If k < 1 OrElse DirectCast(t, TextObject).AutoSize = GraphicsAutoSize.Fit Then
                        f.Dispose()
                        f = MakeFont(t.FontFamily, Math.Max(1, size * k * 0.98F), style)
                    End If
                End If
                Using f
                    Using br As Brush = MakeBrush(t.Fill, r, alpha, tint)
                        If br IsNot Nothing Then g.DrawString(text, f, br, r, sf)
                    End Using
                End Using
            End Using
        End Sub

        Private Shared Function MakeFont(ByVal family As String, ByVal size As Single, ByVal style As FontStyle) As Font
            Try
                Return New Font(family, size, style, GraphicsUnit.Pixel)
            Catch
                Return New Font(FontFamily.GenericSansSerif, size, style, GraphicsUnit.Pixel)
            End Try
        End Function

        Private Shared Sub DrawImage(ByVal g As Graphics, ByVal io As ImageObject, ByVal r As RectangleF, ByVal alpha As Single, ByVal tint As Nullable(Of Color))
            Dim img As Image = io.Bitmap.GetImage()
            If tint.HasValue OrElse img Is Nothing Then
                ' No picture yet: a grey box with a cross.
                Using br As New SolidBrush(If(tint.HasValue, tint.Value, Color.FromArgb(CInt(128 * alpha), Color.Gray)))
                    g.FillRectangle(br, r)
                End Using
                If Not tint.HasValue Then g.DrawLine(Pens.DarkGray, r.Location, New PointF(r.Right, r.Bottom))
                Exit Sub
            End If
            Dim d As RectangleF = r
            Select Case io.SizeMode
                Case GraphicsBitmapSizeMode.Clipped
                    d = New RectangleF(r.X, r.Y, img.Width, img.Height)
                Case GraphicsBitmapSizeMode.Uniform, GraphicsBitmapSizeMode.UniformToFill
                    Dim k As Single = If(io.SizeMode = GraphicsBitmapSizeMode.Uniform, Math.Min(r.Width / img.Width, r.Height / img.Height), Math.Max(r.Width / img.Width, r.Height / img.Height))
                    d = New RectangleF(r.X + (r.Width - img.Width * k) / 2, r.Y + (r.Height - img.Height * k) / 2, img.Width * k, img.Height * k)
            End Select
            Dim state = g.Save()
            GraphicsEffectRenderer.ClipTo(g, r)
            Using ia As ImageAttributes = AlphaAttributes(alpha)
                ' The rectangle form: Mono's GDI+ draws nothing for the three-point form under a scale (thumbnails).
                g.DrawImage(img, Rectangle.Round(d), 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, ia)
            End Using
            g.Restore(state)
        End Sub

        ''' <summary>A 21x21 pattern with the three corner squares, its cells taken from the text's hash.</summary>
        Private Shared Sub DrawQR(ByVal g As Graphics, ByVal q As QRObject, ByVal r As RectangleF, ByVal alpha As Single, ByVal tint As Nullable(Of Color))
            Using br As Brush = MakeBrush(q.Fill, r, alpha, tint)
                If br Is Nothing Then Exit Sub
                Const n As Integer = 21
                Dim cell As Single = Math.Min(r.Width, r.Height) / n
                ' Every cell outside the three 7x7 corner squares comes from a Random seeded with
                ' the text's hash, so the pattern encodes nothing and a QR scanner cannot read it,
                ' unlike a real QR code, which encodes the text itself; in .NET Core,
                ' String.GetHashCode is randomised per process, so the same text can draw a
                ' different pattern on each run.
                Dim rnd As New Random(If(q.Text, "").GetHashCode())
                For y As Integer = 0 To n - 1
                    For x As Integer = 0 To n - 1
                        Dim finder As Boolean = (x < 7 AndAlso y < 7) OrElse (x >= n - 7 AndAlso y < 7) OrElse (x < 7 AndAlso y >= n - 7)
                        Dim dark As Boolean
                        If finder Then
                            Dim fx As Integer = x Mod (n - 7), fy As Integer = y Mod (n - 7)
                            If x >= n - 7 Then fx = x - (n - 7)
                            If y >= n - 7 Then fy = y - (n - 7)
                            dark = fx = 0 OrElse fy = 0 OrElse fx = 6 OrElse fy = 6 OrElse (fx >= 2 AndAlso fx <= 4 AndAlso fy >= 2 AndAlso fy <= 4)
                        Else
                            dark = rnd.Next(2) = 1
                        End If
                        If dark Then g.FillRectangle(br, r.X + x * cell, r.Y + y * cell, cell, cell)
                    Next
                Next
            End Using
        End Sub

        ''' <summary>
        ''' One object alone as a PNG stream: at its own size (width 0), or fitted into width x height with room
        ''' around it for its effects.
        ''' </summary>
        Public Shared Function RenderObjectToStream(ByVal o As GraphicsObject, ByVal width As Integer, ByVal height As Integer) As IO.Stream
            Dim r As GraphicsRectangleF = o.GetBounds()
            Dim fit As Boolean = width > 0 AndAlso height > 0
            If Not fit Then
                width = Math.Max(1, CInt(Math.Ceiling(r.Width)))
                height = Math.Max(1, CInt(Math.Ceiling(r.Height)))
            End If
            Using bmp As New Bitmap(width, height, PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(bmp)
                    Prepare(g)
                    g.Clear(Color.Transparent)
                    If fit Then
                        Dim k As Single = Math.Min(width * 0.6F / Math.Max(1, r.Width), height * 0.6F / Math.Max(1, r.Height))
                        g.TranslateTransform(width / 2.0F, height / 2.0F)
                        g.ScaleTransform(k, k)
                        g.TranslateTransform(-(r.X + r.Width / 2), -(r.Y + r.Height / 2))
                    Else
                        g.TranslateTransform(-r.X, -r.Y)
                    End If
                    RenderObject(g, o, 1)
                End Using
                Dim ms As New IO.MemoryStream()
                bmp.Save(ms, ImageFormat.Png)
                ms.Position = 0
                Return ms
            End Using
        End Function

        ''' <summary>The whole composition scaled to width x height over a background colour.</summary>
        Public Shared Function RenderDocument(ByVal c As GraphicsCompositionRenderBase, ByVal width As Integer, ByVal height As Integer, ByVal background As Color) As Bitmap
            Dim bmp As New Bitmap(Math.Max(1, width), Math.Max(1, height), PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(bmp)
                DrawDocument(g, c, width, height, background)
            End Using
            Return bmp
        End Function

        Friend Shared Sub DrawDocument(ByVal g As Graphics, ByVal c As GraphicsCompositionRenderBase, ByVal width As Integer, ByVal height As Integer, ByVal background As Color)
            Prepare(g)
            g.Clear(background)
            Dim s As GraphicsSize = c.Size
            g.ScaleTransform(width / CSng(Math.Max(1, s.Width)), height / CSng(Math.Max(1, s.Height)))
            RenderComposition(g, c, 1)
            g.ResetTransform()
        End Sub
    End Class

End Namespace
