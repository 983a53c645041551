' Stand-in for the graphics engine (GraphicsEngine): arranging objects - drawing order, docking to the edges of
' their composition, aligning a group within it, the extent of several objects and cropping a layer to its
' contents.
Namespace GraphicsEngine

    Public Enum GraphicsAlign
        Left
        Center
        Right
        Top
        Middle
        Bottom
    End Enum

    Public Enum GraphicsDock
        Top
        Fill
        Left
        Right
        Bottom
    End Enum

    Partial Public MustInherit Class GraphicsObject

        ''' <summary>One place up in the drawing order.</summary>
        Public Sub MoveForward()
            ZIndex = ZIndex + 1
        End Sub

        ''' <summary>One place down in the drawing order.</summary>
        Public Sub MoveBack()
            ZIndex = Math.Max(0, ZIndex - 1)
        End Sub

        Public Sub MoveToFront()
            If OwnerComposition IsNot Nothing Then ZIndex = OwnerComposition.Count - 1
        End Sub

        Public Sub MoveToBack()
            ZIndex = 0
        End Sub

        ''' <summary>Sizes the object along an edge of its composition (or over all of it).</summary>
        Public Sub Dock(ByVal d As GraphicsDock)
            If OwnerComposition Is Nothing Then Exit Sub
            Dim s As GraphicsSize = OwnerComposition.Size
            Dim b As GraphicsRectangleF = GetBounds()
            Select Case d
                Case GraphicsDock.Fill : b = New GraphicsRectangleF(0, 0, s.Width, s.Height)
                Case GraphicsDock.Top : b = New GraphicsRectangleF(0, 0, s.Width, b.Height)
                Case GraphicsDock.Bottom : b = New GraphicsRectangleF(0, s.Height - b.Height, s.Width, b.Height)
                Case GraphicsDock.Left : b = New GraphicsRectangleF(0, 0, b.Width, s.Height)
                Case GraphicsDock.Right : b = New GraphicsRectangleF(s.Width - b.Width, 0, b.Width, s.Height)
            End Select
            SetBounds(b)
        End Sub

        ''' <summary>
        ''' The rectangle around the objects: in their compositions' coordinates (ownSpace), or else in the
        ''' root's, adding the offsets of the layers they are in.
        ''' </summary>
        Public Shared Function GetExtent(ByVal objs() As GraphicsObject, ByVal ownSpace As Boolean) As GraphicsRectangleF
            Dim first As Boolean = True
            Dim x0, y0, x1, y1 As Single
            For Each o In objs
                Dim b As GraphicsRectangleF = o.GetBounds()
                If Not ownSpace AndAlso o.OwnerComposition IsNot Nothing AndAlso o.OwnerComposition.GetOwner() IsNot Nothing Then
                    Dim lb = o.OwnerComposition.GetOwner().GetBounds()
                    b.X += lb.X
                    b.Y += lb.Y
                End If
                If first OrElse b.X < x0 Then x0 = b.X
                If first OrElse b.Y < y0 Then y0 = b.Y
                If first OrElse b.Right > x1 Then x1 = b.Right
                If first OrElse b.Bottom > y1 Then y1 = b.Bottom
                first = False
            Next
            Return New GraphicsRectangleF(x0, y0, x1 - x0, y1 - y0)
        End Function
    End Class

    Partial Public Class GraphicsCompositionRenderBase

        ''' <summary>bounds moved to an edge or the centre of this composition.</summary>
        Public Function Align(ByVal a As GraphicsAlign, ByVal bounds As GraphicsRectangleF) As GraphicsRectangleF
            Dim s As GraphicsSize = Size
            Select Case a
                Case GraphicsAlign.Left : bounds.X = 0
                Case GraphicsAlign.Center : bounds.X = (s.Width - bounds.Width) / 2
                Case GraphicsAlign.Right : bounds.X = s.Width - bounds.Width
                Case GraphicsAlign.Top : bounds.Y = 0
                Case GraphicsAlign.Middle : bounds.Y = (s.Height - bounds.Height) / 2
                Case GraphicsAlign.Bottom : bounds.Y = s.Height - bounds.Height
            End Select
            Return bounds
        End Function
    End Class

    Partial Public Class LayerObject

        ''' <summary>Shrinks the layer to the extent of its objects, leaving them where they are drawn.</summary>
        Public Sub CropLayer()
            Dim objs = Composition.Objects
            If objs.Length = 0 Then Exit Sub
            Dim ext = GetExtent(objs, True)
            For Each o In objs
                o.X -= ext.X
                o.Y -= ext.Y
            Next
            Dim b = GetBounds()
            SetBounds(New GraphicsRectangleF(b.X + ext.X, b.Y + ext.Y, ext.Width, ext.Height))
        End Sub
    End Class

End Namespace
