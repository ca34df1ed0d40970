' Clicking the import-format label opens a TestImportFormat dialog seeded with a sample field from
' the Word selection and a copy of this control's format list, and writes the list back only on
' OK.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Tools

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    Private Sub lblDesignImportFormat_Click( _
ByVal sender As System.Object, _
ByVal e As System.EventArgs) Handles lblDesignImportFormat.Click

        Try

            Dim ifmt As New TestImportFormat

            Dim myselection As Word.Selection = Globals.ThisAddIn.Application.Selection

            ' Only the first selected field is normalized and shown as the sample; with none, the
            ' sample box is left untouched.
            If myselection.Fields.Count > 0 Then
                Dim fld As Word.Field = myselection.Fields(1)

                NormalizeENDataFields2(fld)

                ifmt.tbSampleField.Text = fld.Code.Text
            End If



            ifmt.cmbImportFormat.Items.Clear()

            For Each itm As Object In cmbImportFormat.Items
                ifmt.cmbImportFormat.Items.Add(itm)
            Next
            ifmt.cmbImportFormat.SelectedIndex = cmbImportFormat.SelectedIndex


            If ifmt.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The list is cleared and refilled, so entries removed in the dialog vanish here
                ' too.
                cmbImportFormat.Items.Clear()
                For Each itm As Object In ifmt.cmbImportFormat.Items
                    cmbImportFormat.Items.Add(itm)
                Next

                ' This is set after the refill so the index refers to the copied items.
                cmbImportFormat.SelectedIndex = ifmt.cmbImportFormat.SelectedIndex
            End If

            ifmt.Dispose()
        Catch ex As Exception
            MyLog("Error...lblDesignImportFormat_Click")
        End Try
    End Sub

End Class
