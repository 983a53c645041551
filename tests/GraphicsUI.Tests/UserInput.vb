Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives GraphicsUI's forms and controls the way a user's mouse and clicks do.</summary>
Friend Module UserInput

    ''' <summary>Sends a left-button mouse event (OnMouseDown, OnMouseMove, OnMouseClick) to a control.</summary>
    Sub Mouse(ByVal c As Control, ByVal handler As String, ByVal x As Integer, ByVal y As Integer)
        Dim m As MethodInfo = GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic)
        m.Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>Shows the dialog modally and runs the user's actions inside it; failures there come back here.</summary>
    Function RunModal(ByVal dlg As Form, ByVal actions As Action) As DialogResult
        Dim err As Exception = Nothing
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               Try
                                   actions()
                               Catch ex As Exception
                                   err = ex
                                   dlg.Close()
                               End Try
                           End Sub
        t.Start()
        Dim r As DialogResult = dlg.ShowDialog()
        t.Dispose()
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
        Return r
    End Function
End Module
