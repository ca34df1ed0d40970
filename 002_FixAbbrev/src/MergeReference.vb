''' <summary>
''' Merges two references: the left column shows the reference that goes, the right column the one
''' that stays and takes the edits made there. The s fields hold the kept reference as it was.
''' </summary>
Public Class MergeReference
    Inherits System.Windows.Forms.Form

    Public sAU1, sYR, sTI, sVO, sPG, sPMID, sJN, sAUs, sNotes, sHead As String

    Friend WithEvents rtbAU1, rtbTI, rtbYR, rtbVO, rtbPG, rtbPMID, rtbJN, rtbAUs, rtbNotes, rtbHeadings As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' The boxes ending in 2 fill the editable right column. Their counterparts are set read-only
    ''' in InitializeComponent, so only the kept reference can be edited.
    ''' </summary>
    Friend WithEvents rtbAU12, rtbTI2, rtbYR2, rtbVO2, rtbPG2, rtbPMID2, rtbJN2, rtbAUs2, rtbNotes2, rtbHeadings2 As System.Windows.Forms.RichTextBox
    Friend WithEvents tlpMerge As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.rtbAU1 = New RichTextBox : Me.rtbTI = New RichTextBox : Me.rtbYR = New RichTextBox : Me.rtbVO = New RichTextBox : Me.rtbPG = New RichTextBox
        Me.rtbPMID = New RichTextBox : Me.rtbJN = New RichTextBox : Me.rtbAUs = New RichTextBox : Me.rtbNotes = New RichTextBox : Me.rtbHeadings = New RichTextBox
        Me.rtbAU12 = New RichTextBox : Me.rtbTI2 = New RichTextBox : Me.rtbYR2 = New RichTextBox : Me.rtbVO2 = New RichTextBox : Me.rtbPG2 = New RichTextBox
        Me.rtbPMID2 = New RichTextBox : Me.rtbJN2 = New RichTextBox : Me.rtbAUs2 = New RichTextBox : Me.rtbNotes2 = New RichTextBox : Me.rtbHeadings2 = New RichTextBox
        Me.tlpMerge = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tlpMerge: a row for each part of the reference, the one that goes on the left
        '
        Dim sLabels() As String = {"First author", "Title", "Year", "Volume", "Pages", "PMID", "Journal", "Authors", "Notes", "Heading"}
        Dim rtbFrom() As RichTextBox = {rtbAU1, rtbTI, rtbYR, rtbVO, rtbPG, rtbPMID, rtbJN, rtbAUs, rtbNotes, rtbHeadings}
        Dim rtbTo() As RichTextBox = {rtbAU12, rtbTI2, rtbYR2, rtbVO2, rtbPG2, rtbPMID2, rtbJN2, rtbAUs2, rtbNotes2, rtbHeadings2}
        Me.tlpMerge.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMerge.ColumnCount = 3
        Me.tlpMerge.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tlpMerge.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.tlpMerge.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.tlpMerge.RowCount = sLabels.Length + 2
        Me.tlpMerge.Controls.Add(New Label With {.Text = "Removed", .AutoSize = True}, 1, 0)
        Me.tlpMerge.Controls.Add(New Label With {.Text = "Kept", .AutoSize = True}, 2, 0)
        For i As Integer = 0 To sLabels.Length - 1
            Me.tlpMerge.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0!))
            rtbFrom(i).Dock = DockStyle.Fill
            rtbFrom(i).ReadOnly = True
            rtbTo(i).Dock = DockStyle.Fill
            Me.tlpMerge.Controls.Add(New Label With {.Text = sLabels(i), .AutoSize = True}, 0, i + 1)
            Me.tlpMerge.Controls.Add(rtbFrom(i), 1, i + 1)
            Me.tlpMerge.Controls.Add(rtbTo(i), 2, i + 1)
        Next
        Me.tlpMerge.Controls.Add(Me.btnOK, 1, sLabels.Length + 1)
        Me.tlpMerge.Controls.Add(Me.btnCancel, 2, sLabels.Length + 1)
        '
        'btnOK, btnCancel
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Text = "Merge"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Text = "Cancel"
        '
        'MergeReference
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(600, 440)
        Me.Controls.Add(Me.tlpMerge)
        Me.Name = "MergeReference"
        Me.Text = "Merge references"
        Me.ResumeLayout(False)
    End Sub

End Class
