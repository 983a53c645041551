Imports System.Reflection
Imports GraphicsEngine
Imports GTDesigner

Public Class MainWindowTests

    ''' <summary>
    ''' Behind the licence check the main window shows a blank document: one empty layer, listed as
    ''' Layer1 in the layers list, the document's format in the status bar, and a title naming it.
    ''' </summary>
    <Fact>
    Public Sub ShowsBlankDocumentWithItsFirstLayerFormatAndTitle()
        Dim frm = GTHarness.MainForm()
        GTHarness.Run(Sub()
                          Dim inst = DirectCast(GTHarness.FormField("m_Instance"), GraphicsInstance)
                          Dim layer = Assert.IsType(Of LayerObject)(Assert.Single(inst.Composition.Objects))
                          Assert.Empty(layer.Composition.Objects)
                          Dim rows = DirectCast(GetType(UIObjectList).GetField("m_Items", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm.oObjects), IEnumerable)
                          Assert.Equal({"Layer1"}, rows.Cast(Of Object).Select(Function(r) CStr(r.Element.Name)))
                          Assert.Equal(inst.Document.Format.ToString(), frm.lblFormat.Text)
                          Assert.StartsWith(UIHelper.Title & " - ", frm.Text)
                      End Sub)
    End Sub

End Class
