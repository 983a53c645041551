''' <summary>
''' Hosts a UIFontComboBox on a C1 ribbon, and defines a combo base that swallows Alt+Down and turns
''' left mouse presses into OnClick, so the native list is never opened.
''' </summary>
Public Class UIFontControlHost
    Inherits C1.Win.C1Ribbon.RibbonControlHost
    Public Sub New()
        MyBase.New(New UIFontComboBox)
    End Sub
End Class

Public Class UICustomComboBox
    Inherits UIComboBox
    Public Overrides Function PreProcessMessage(ByRef msg As System.Windows.Forms.Message) As Boolean
        Const WM_SYSKEYDOWN As Integer = &H104
        ' Alt+Down would open the native list, and returning True marks the key as handled.
        If msg.Msg = WM_SYSKEYDOWN Then
            Dim key As Keys = CType(CType(msg.WParam, Integer), Keys)
            key = key And Keys.KeyCode
            Select Case key
                Case Keys.Down
                    Return True
            End Select
        End If
        Return MyBase.PreProcessMessage(msg)
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' Left-button down and double-click skip base handling entirely.
            Case &H201, &H203
                Call OnClick(EventArgs.Empty)
                Return
        End Select
        MyBase.WndProc(m)
    End Sub
End Class
