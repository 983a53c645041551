' Shared helpers for the designer's user interface. Some fill standard and ribbon combo boxes from
' enum members and map the displayed text back to values. Others show message boxes that use one
' shared caption, and the error helpers also log the error. The rest check modifier keys and
' search the accessibility tree by name. Title should be set before any dialog is shown, because
' every message box reads it as its caption.
Imports C1.Win.C1Ribbon
Imports GraphicsEngine

Public Class UIHelper
    ''' <summary>
    ''' Shared by all callers; MessageBox uses it as the caption of every dialog.
    ''' </summary>
    Private Shared m_Title As String

    Public Shared Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
        End Set
    End Property

    ''' <summary>
    ''' Fills a combobox with font weights
    ''' </summary>
    ''' <param name="cCombo">The targets combobox</param>
    ''' <param name="iValue">The current font weight</param>
    Public Shared Sub FillFontWeights(ByVal cCombo As RibbonComboBox, ByVal iValue As GraphicsFontWeight)
        ' The combo stays disabled while it is cleared and refilled, and is enabled again once all
        ' items are added.
        cCombo.Enabled = False
        cCombo.Items.Clear()

        ' Normal and Bold always take indexes 0 and 1, and the remaining weights follow in enum
        ' order; if iValue matches no member, this method sets no index.
        cCombo.Items.Add(GraphicsFontWeight.Normal.ToString)
        If iValue = GraphicsFontWeight.Normal Then cCombo.SelectedIndex = 0
        cCombo.Items.Add(GraphicsFontWeight.Bold.ToString)
        If iValue = GraphicsFontWeight.Bold Then cCombo.SelectedIndex = 1

        For Each i As GraphicsFontWeight In [Enum].GetValues(iValue.GetType())
            If i <> GraphicsFontWeight.Normal And i <> GraphicsFontWeight.Bold Then
                cCombo.Items.Add(i.ToString)

                If i = iValue Then
                    cCombo.SelectedIndex = cCombo.Items.Count - 1
                End If
            End If
        Next

        cCombo.Enabled = True
    End Sub

    ''' <summary>
    ''' Fills a combobox with enumeration strings
    ''' </summary>
    ''' <param name="cCombo">The combobox to fill</param>
    ''' <param name="eEnum">The targeted enum</param>
    ''' <param name="iValue">The enumeration value that is selected</param>
    Public Shared Sub FillComboFromEnum(ByVal cCombo As Windows.Forms.ComboBox, ByVal eEnum As [Enum], ByVal iValue As Integer)
        cCombo.Enabled = False
        cCombo.Items.Clear()

        ' eEnum serves only for its type, and selection compares underlying values; for an enum
        ' with A = 0 and B = 5, an iValue of 5 selects index 1.
        For Each i As Object In [Enum].GetValues(eEnum.GetType())
            cCombo.Items.Add(i.ToString)

            If CInt(i) = iValue Then
                cCombo.SelectedIndex = cCombo.Items.Count - 1
            End If
        Next

        cCombo.Enabled = True
    End Sub


    Public Shared Sub FillComboFromEnum(ByVal cCombo As RibbonComboBox, ByVal eEnum As [Enum], ByVal iValue As Integer)
        cCombo.Enabled = False
        cCombo.Items.Clear()

        ' Same as the standard ComboBox overload, applied to a ribbon combo box.
        For Each i As Object In [Enum].GetValues(eEnum.GetType())
            cCombo.Items.Add(i.ToString)

            If CInt(i) = iValue Then
                cCombo.SelectedIndex = cCombo.Items.Count - 1
            End If
        Next

        cCombo.Enabled = True
    End Sub

    Public Shared Sub SelectComboFromEnum(ByVal cCombo As Windows.Forms.ComboBox, ByVal valueString As String)
        ' Selects the first item whose text equals valueString; with no match, the current
        ' selection is left unchanged.
        For i As Integer = 0 To cCombo.Items.Count - 1
            If cCombo.Items(i).ToString = valueString Then
                cCombo.SelectedIndex = i
                Return
            End If
        Next
    End Sub


    Public Shared Function GetEnumFromCombo(ByVal cCombo As Windows.Forms.ComboBox, ByVal eEnum As [Enum]) As Integer
        For Each i As Object In [Enum].GetValues(eEnum.GetType())
            ' Matches the combo's text against member names; when none matches, 0 is returned,
            ' which looks the same as a member whose value is 0.
            If i.ToString = cCombo.Text Then Return CInt(i)
        Next
        Return 0
    End Function


    Public Shared Function GetEnumFromCombo(ByVal cCombo As RibbonComboBox, ByVal eEnum As [Enum]) As Integer
        For Each i As Object In [Enum].GetValues(eEnum.GetType())
            If i.ToString = cCombo.Text Then Return CInt(i)
        Next
        Return 0
    End Function

    Public Shared Function ShowConfirmation(ByVal message As String) As Boolean
        ' Only a Yes answer returns True; closing the dialog any other way gives False.
        If MessageBox(message, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows an error to the user
    ''' </summary>
    ''' <param name="message">The error message</param>
    Public Shared Sub ShowError(ByVal message As String, ByVal source As String)
        ' Wrapping the text in a GraphicsException sends plain messages through the same logging
        ' and display path as real exceptions.
        ShowError(New GraphicsException(message), source)
    End Sub

    ''' <summary>
    ''' Shows an exception to the user
    ''' </summary>
    ''' <param name="ex">The error exception</param>
    ''' <param name="source">The source of the exception if otherwise not stated</param>
    Public Shared Sub ShowError(ByVal ex As Exception, ByVal source As String)
        ' The error is logged before the modal dialog opens, so the entry exists even while the
        ' user has not yet dismissed it.
        GraphicsLogging.WriteError(ex, source)
        MessageBox(ex.Message + vbCrLf + "Source: " + source, MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' Shows a generic (messagebox style) message to the user
    ''' </summary>
    ''' <param name="prompt">The message</param>
    ''' <param name="buttons">The buttons to show</param>
    Public Shared Function MessageBox(ByVal prompt As String, ByVal buttons As MsgBoxStyle) As MsgBoxResult
        Return MsgBox(prompt, buttons, m_Title)
    End Function


    Public Shared Function IsShiftKey() As Boolean
        ' Compares for exact equality, so Shift held together with Ctrl or Alt returns False;
        ' IsCtrlKey behaves the same way for Ctrl.
        If Control.ModifierKeys = Windows.Forms.Keys.Shift Then
            Return True
        End If
        Return False
    End Function


    Public Shared Function IsCtrlKey() As Boolean
        If Control.ModifierKeys = Windows.Forms.Keys.Control Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Searches an accessible object by name
    ''' </summary>
    Public Shared Function FindAccessibleObject(ByVal o As System.Windows.Forms.AccessibleObject, ByVal name As String) As System.Windows.Forms.AccessibleObject
        ' Searches depth first, comparing each child before its descendants, and returns the first
        ' match; o itself is never compared, and Nothing means no match.
        For iC As Integer = 0 To o.GetChildCount - 1
            Dim c As System.Windows.Forms.AccessibleObject = o.GetChild(iC)
            If c.Name = name Then Return c

            c = FindAccessibleObject(c, name)
            If c IsNot Nothing Then Return c
        Next
        Return Nothing
    End Function
End Class
