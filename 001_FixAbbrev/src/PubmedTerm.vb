''' <summary>
''' Dialog for editing three text settings: the caller sets the public fields before showing it,
''' Load copies them into the controls, and OK copies the edited text back.
''' </summary>
Public Class PubmedTerm
    Public sDispMax As String
    Public sSearchTerm As String
    Public sReport As String
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        sDispMax = tbDispMax.Text
        sSearchTerm = tbSearchTerm.Text
        sReport = cmbOutput.Text
        Me.Close()

    End Sub

    ''' <summary>
    ''' Cancel leaves the public fields as the caller set them.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub PubmedTerm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        tbSearchTerm.Text = sSearchTerm
        tbDispMax.Text = sDispMax
        cmbOutput.Text = sReport

    End Sub
End Class
