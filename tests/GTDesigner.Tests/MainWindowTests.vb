Imports GraphicsEngine
Imports GTDesigner

Public Class MainWindowTests

    ''' <summary>
    ''' Behind the licence check the main window shows a blank document on the canvas, the ribbon
    ''' with all its tabs and groups, the layers list with the document's first layer, and the
    ''' status bar with the document's format.
    ''' </summary>
    <Fact>
    Public Sub ShowsBlankDocumentRibbonLayersAndStatusBar()
        Dim frm = GTHarness.MainForm()
        GTHarness.Run(Sub()
                          Assert.True(frm.Visible)
                          Dim inst = DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance)
                          Dim objs = inst.Composition.Objects
                          Assert.Single(objs)
                          Dim layer = Assert.IsType(Of LayerObject)(objs(0))
                          Assert.Empty(layer.Composition.Objects)
                          Assert.True(frm.pctPreview.Visible AndAlso frm.pctPreview.Width > 0 AndAlso frm.pctPreview.Height > 0)

                          Assert.True(frm.rMenu.Visible)
                          Assert.Equal({"主页", "样式", "格式", "效果", "动画", "数据"}, frm.rMenu.Tabs.Cast(Of C1.Win.C1Ribbon.RibbonTab).Select(Function(t) t.Text))
                          Assert.Equal(36, frm.rMenu.Tabs.Cast(Of C1.Win.C1Ribbon.RibbonTab).Sum(Function(t) t.Groups.Count))

                          Assert.Same(inst.Composition, frm.oObjects.Composition)
                          Assert.Equal(30, frm.oObjects.Height)

                          Assert.True(frm.cStatusBar.Visible)
                          Assert.Equal(CType(0, GraphicsFormat).ToString(), frm.lblFormat.Text)
                      End Sub)
    End Sub

End Class
