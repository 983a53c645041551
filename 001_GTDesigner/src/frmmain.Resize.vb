' Resizes the open document to a size chosen in the new-document dialog, by rebuilding the current
' composition from its XML on a temporary device and loading the result as a fresh instance.
' Dispose releases the designer components before the base form.
Imports C1.Win.C1Ribbon
Imports System.Drawing.Printing
Imports GraphicsEngine
Imports GraphicsUI

Partial Public Class frmmain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The designer may leave components as Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "文档大小"

    Private Sub cmdResize_Click(sender As System.Object, e As System.EventArgs) Handles cmdResize.Click
        ' 调整大小
        Dim format As GraphicsFormat
        Try
            ' Continues only when PromptSave returns True.
            If PromptSave() Then
                Using frm As New frmNewDocument
                    frm.Text = "调整大小"
                    If frm.ShowDialog = DialogResult.OK Then
                        format = CType(UIHelper.GetEnumFromCombo(frm.cboFormat, format), GraphicsFormat)
                        Dim size As GraphicsSize = GraphicsHelper.GetSizeFromFormat(format)

                        Dim dv As GraphicsDocumentXML = m_Instance.Composition.ToDocument
                        ' The resize runs on a separate composition, so the live instance stays
                        ' untouched until UpdateInstance.
                        Using factory As New DummyFactory
                            Using com As New GraphicsComposition(factory.Device, dv)
                                com.Resize(size)
                                dv = com.ToDocument
                            End Using
                        End Using
                        ' Clearing the file name detaches the resized document from the old file.
                        m_Filename = Nothing
                        UpdateInstance(GTMain.Factory.CreateInstance(dv))
                        UpdateTitle()
                    End If
                End Using
            End If
        Catch ex As Exception
            ' A failure before UpdateInstance leaves the current instance as it was.
            UIHelper.ShowError(ex, "调整大小")
        End Try
    End Sub

#End Region
End Class
