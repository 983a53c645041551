' Builds a ribbon gallery of style presets from the application's styles folder and applies a
' picked preset to every object the base manager reports. The constructor collects .gtxml files
' and, through the graphics dispatcher, has RenderStyles load the first one into StyleTemplate
' entries holding a 64x64 preview, a type name and style XML. UpdateUI enables the tab and refills
' the gallery only when the first object exists and is not a layer. Picking an item applies the
' style as one undo step while preserving each object's geometry, name and anchor, then clears the
' gallery selection.
Imports System
Imports System.Collections.Generic
Imports C1.Win.C1Ribbon
Imports GraphicsEngine
Imports GraphicsUI
Imports System.IO
Imports System.Xml

Partial Public Class UIStylesManager
    Inherits UIManagerBase


    ''' <summary>
    ''' One preset, taken from a child object inside a layer of the style document.
    ''' </summary>
    Private Class StyleTemplate

        Public Preview As System.Drawing.Image
        Public Name As String
        Public Style As XmlNode
        Public TypeName As String

    End Class


    ''' <summary>
    ''' Optional; when set, it is refreshed after a style has been applied.
    ''' </summary>
    Public Sub SetObjectManager(ByVal o As UIObjectsManager)
        m_ObjectsManager = o
    End Sub

    ''' <summary>
    ''' Full paths of the .gtxml files found in the styles folder.
    ''' </summary>
    Private m_StyleSets As New Generic.List(Of String)

    Private WithEvents m_Sets As RibbonMenu
    Private WithEvents m_Styles As RibbonGallery
    Private m_Factory As Global.GraphicsEngine.GraphicsFactory
    Private m_Templates As New Generic.List(Of StyleTemplate)

 
    Private m_ObjectsManager As UIObjectsManager

    Private m_Tab As RibbonTab
  
    Public Sub New(ByVal f As Global.GraphicsEngine.GraphicsFactory, ByVal t As RibbonTab, ByVal mnuSets As RibbonMenu, ByVal galStyles As RibbonGallery)
        m_Factory = f
        m_Tab = t
        m_Sets = mnuSets
        m_Styles = galStyles
     
        ' Directory.GetFiles throws if the styles folder is missing. The extension test is
        ' case-sensitive, so a file ending in ".GTXML" is skipped.
        For Each file As String In Directory.GetFiles(My.Application.Info.DirectoryPath & "\styles")

            If Path.GetExtension(file) = ".gtxml" Then
                m_StyleSets.Add(file)

            End If
        Next
        ' With no style files, no templates are built and UpdateUI is not called here.
        If m_StyleSets.Count > 0 Then
            GraphicsDispatcher.Current.Invoke(Sub()
                                                  RenderStyles(m_StyleSets(0))
                                              End Sub)

            UpdateUI()
        End If

    End Sub

    Protected Overrides Sub UpdateUI()
        ' The rebuild is bracketed by BeginUpdate/EndUpdate, which pairs with the Updating check
        ' in the selection handler.
        BeginUpdate()

        Dim o As GraphicsObject = GetFirstObject()
        ' An empty selection or a layer as the first object disables the whole tab.
        If o IsNot Nothing AndAlso TypeOf o Is LayerObject = False Then
            m_Tab.Enabled = True
            FillStyles()
        Else
            m_Tab.Enabled = False
        End If
        EndUpdate()

        MyBase.UpdateUI()
    End Sub

    Private Sub FillStyles()

        ' The gallery is rebuilt from m_Templates on each enabled update. Each item's Tag carries
        ' its template back to the selection handler.
        m_Styles.Items.Clear()


        For Each template As StyleTemplate In m_Templates
            Dim g As RibbonGalleryItem = m_Styles.Items.Add(template.Name)

            g.LargeImage = template.Preview
            g.Tag = template
        Next

    End Sub

    Private Sub m_Styles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Styles.SelectedIndexChanged

        If Updating = False Then
            Dim g As RibbonGalleryItem = m_Styles.SelectedItem
            If g IsNot Nothing Then
                Dim template As StyleTemplate = g.Tag
                ' Nothing is applied unless the item holds a template with style XML and there are
                ' objects to change.
                If template IsNot Nothing AndAlso template.Style IsNot Nothing AndAlso GetAllObjects() IsNot Nothing Then
                    Dim undo As GraphicsEditorUndo = GetEditorUndo()
                    ' Without an undo object the style is not applied at all.
                    If undo IsNot Nothing Then

                        undo.Begin("应用样式")
                        For Each o As GraphicsObject In GetAllObjects()
                            ' Each object's prior style is recorded before FromXML overwrites it,
                            ' so a single undo reverts the whole batch.
                            undo.Add(o, GraphicsEditorChangeType.RemoveStyle)

                            Dim LocationProp As GraphicsProperty = o.GetProperty("Location")
                            Dim DimensionsProp As GraphicsProperty = o.GetProperty("Dimensions")
                            Dim TransformsProp As GraphicsProperty = o.GetProperty("变换")

                            Dim NameProp As GraphicsProperty = o.GetProperty("Name")
                            Dim AnchorProp As GraphicsProperty = o.GetProperty("Anchor")

                            ' These properties are passed to FromXML as ones to skip. Objects
                            ' therefore keep their location, dimensions, name, anchor and the
                            ' property read into TransformsProp.
                            Dim ignores As New List(Of GraphicsProperty)


                            ignores.Add(LocationProp)
                            ignores.Add(DimensionsProp)
                            ignores.Add(TransformsProp)
                            ignores.Add(NameProp)
                            ignores.Add(AnchorProp)

                            o.FromXML(template.Style, ignores.ToArray(), template.TypeName)

                        Next

                        undo.Commit(False)

                        BeginUpdate()
                        ' Resetting the index to -1 lets the same preset be picked again. It runs
                        ' under BeginUpdate so the resulting change event is ignored.
                        m_Styles.SelectedIndex = -1
                        EndUpdate()
                        If m_ObjectsManager IsNot Nothing Then
                            m_ObjectsManager.Refresh()
                        End If

                    End If
                End If
            End If

        End If

    End Sub

    Private Sub RenderStyles(ByVal szFilename As String)


        m_Templates.Clear()
        Using doc As GraphicsDocument = m_Factory.OpenDocument(m_StyleSets(0))
            Using comp As New GraphicsComposition(m_Factory.Device, doc)
                For Each o As GraphicsObject In comp.Objects
                    ' Only children of layer objects become templates; top-level objects that are
                    ' not layers are passed over.
                    If TypeOf o Is LayerObject Then
                        For Each sub_obj As GraphicsObject In CType(o, LayerObject).Composition.Objects

                            ' Each child is resized to 64x64 before rendering, so all previews
                            ' share one size.
                            sub_obj.Width = 64
                            sub_obj.Height = 64
                            Using stream As System.IO.Stream = sub_obj.RenderToStream()

                                Dim t As New StyleTemplate
                                t.Name = sub_obj.Name
                                ' Copying into a new Bitmap detaches the preview from the stream,
                                ' which Image.FromStream needs open for the image's lifetime.
                                Using img As System.Drawing.Image = System.Drawing.Image.FromStream(stream)
                                    t.Preview = New System.Drawing.Bitmap(img)
                                End Using
                                t.TypeName = sub_obj.XMLAttribute.TypeName

                                ' A fresh XmlDocument per template owns the node that ToXML
                                ' returns.
                                Dim xml As New XmlDocument
                                t.Style = sub_obj.ToXML(xml, GraphicsXMLFlags.Styles)
                                m_Templates.Add(t)

                            End Using
                        Next
                    End If
                Next
            End Using
        End Using


    End Sub

End Class
