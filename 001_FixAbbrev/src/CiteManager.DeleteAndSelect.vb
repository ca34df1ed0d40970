' Handles the reference list's context menu and mouse actions: deleting highlighted references
' from the list, from the active Word document's citation fields, or both, merging two references,
' and highlighting, collapsing and dragging rows. The list clbDatabase and the string list sDB
' stay index-aligned, and each sDB entry is a tagged record read with regular expressions. A
' document citation counts as a given reference when its first-author surname, year and title
' equal the record's. clbDatabase_MouseDown stores the right-clicked row in nItemRightClick, and
' the delete handlers highlight that row before acting on all highlighted rows.
Imports Microsoft.Office.Tools.Word
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop
Imports System.IO


Partial Public Class CiteManager

    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Removes every highlighted row from both the list and sDB. The loop runs from the last index
    ''' down, so RemoveAt on row i never shifts a row not yet visited; counting upward would skip
    ''' the row that slides into position i.
    ''' </summary>
    Private Sub FromThisListToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromThisListToolStripMenuItem.Click
        Try
            ' The right-clicked row is highlighted first, so it is deleted even if the user had
            ' not marked it.
            clbDatabase.SetProperty(nItemRightClick, pHighlight, cHighlight)
            For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
                If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then
                    ' bInternalChange is False only while the list row is being removed and is
                    ' left True afterwards.
                    bInternalChange = False
                    clbDatabase.Items.RemoveAt(i)
                    bInternalChange = True
                    ' Removing the same index from sDB keeps it aligned with the list, so the two
                    ' removals must stay together.
                    sDB.RemoveAt(i)
                End If
            Next
        Catch ex As System.Exception
            MyLog("Error...FromThisListToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the citations of every highlighted reference from the whole document but keeps the
    ''' rows in the list.
    ''' </summary>
    Private Sub FromDocumentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromDocumentToolStripMenuItem.Click
        Try
            clbDatabase.SetProperty(nItemRightClick, pHighlight, cHighlight)
            For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
                If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then
                    DeleteRefInDocument(i, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                End If
            Next
        Catch ex As System.Exception
            MyLog("Error...FromDocumentToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes each highlighted reference from the document and then from the list. The document
    ''' step must come first, because RemoveRefFromField reads the record from sDB(i), which the
    ''' later RemoveAt discards.
    ''' </summary>
    Private Sub FromBothToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromBothToolStripMenuItem.Click
        Try
            clbDatabase.SetProperty(nItemRightClick, pHighlight, cHighlight)
            For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
                If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then
                    DeleteRefInDocument(i, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                    bInternalChange = False
                    clbDatabase.Items.RemoveAt(i)
                    bInternalChange = True
                    sDB.RemoveAt(i)
                End If
            Next
        Catch ex As System.Exception
            MyLog("Error...FromBothToolStripMenuItem_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Strips the record sDB(nIndex) from every citation field of the active document, with
    ''' revision tracking off so the edits are not recorded as tracked changes.
    ''' </summary>
    Public Sub DeleteRefInDocument(ByVal nIndex As Integer, ByVal _bTrackRev As Boolean)
        Dim app As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
        Dim doc As Microsoft.Office.Interop.Word.Document = app.ActiveDocument
        ' The argument is replaced by the document's current setting, so the Finally block
        ' restores the state the document had on entry, whatever the caller passed.
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try
            ' Exit Sub inside the Try still runs Finally, so tracking is restored even for a
            ' document without fields.
            If doc.Fields.Count = 0 Then Exit Sub
            Dim fld As Field
            ' Backwards, so a field deleted here does not shift the ones still to come.
            For nField As Integer = doc.Fields.Count To 1 Step -1
                fld = doc.Fields(nField)
                ' RemoveRefFromField can delete the whole field, which lowers doc.Fields.Count by
                ' one.
                RemoveRefFromField(fld, nIndex)
            Next
        Catch ex As System.Exception
            MyLog("Error...DeleteRefInDocument")
        Finally
            doc.TrackRevisions = _bTrackRev
        End Try
    End Sub

    ''' <summary>
    ''' Removes the highlighted references only from fields inside the current selection. No list
    ''' rows are removed, so the outer loop can run forward, while the field loop runs backward
    ''' because a field may be deleted. Revision tracking is not switched off here.
    ''' </summary>
    Private Sub SelectedFromDocumentSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectedFromDocumentSelectionToolStripMenuItem.Click
        Try
            Dim sel As Microsoft.Office.Interop.Word.Selection = Globals.ThisAddIn.Application.Selection
            ' With no field in the selection, the handler leaves before the right-clicked row is
            ' highlighted.
            If sel.Fields.Count = 0 Then Exit Sub
            clbDatabase.SetProperty(nItemRightClick, pHighlight, cHighlight)
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then
                    Dim fld As Field
                    For nField As Integer = sel.Fields.Count To 1 Step -1
                        fld = sel.Fields(nField)
                        RemoveRefFromField(fld, i)
                    Next
                End If
            Next
        Catch ex As System.Exception
            MyLog("Error...SelectedFromDocumentSelectionToolStripMenuItem_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Removes from one field every citation whose first-author surname, year and title equal those
    ''' of sDB(nIndex), then writes the rebuilt code back or deletes the field. A field without
    ''' FS.CITE or &lt;MedCite is skipped, and a field with no match is left untouched.
    ''' </summary>
    Public Sub RemoveRefFromField(ByRef fld As Field, ByVal nIndex As Integer)
        Dim sCite As String, sNewCite As String
        Dim sFound, sAU1, sFoundAU1, sYR, sFoundYR, sTI, sFoundTI As String
        Dim aFields() As String
        Dim bOK As Boolean
        Dim prefix As String
        Try
            sCite = sDB(nIndex)
            ' A tag missing from the record gives an empty string, which then equals the same
            ' missing tag in a citation.
            sAU1 = System.Text.RegularExpressions.Regex.Match(sCite, "<AU1>(.*)</AU1>").Groups(1).Value
            ' Cut at its last comma, as each found first author is below.
            sAU1 = System.Text.RegularExpressions.Regex.Replace(sAU1, "(.*),.*", "$1")
            sYR = System.Text.RegularExpressions.Regex.Match(sCite, "<YR>(.*)</YR>").Groups(1).Value
            sTI = System.Text.RegularExpressions.Regex.Match(sCite, "<TI>(.*)</TI>").Groups(1).Value
            sFound = ""
            prefix = "" + vbCrLf
            bOK = False
            sNewCite = " ADDIN FS.CITE <FSCite>"
            sFound = fld.Code.Text
            If System.Text.RegularExpressions.Regex.IsMatch(sFound, "FS.CITE") Then
                If System.Text.RegularExpressions.Regex.IsMatch(sFound, "<MedCite") Then
                    ' Any text in the field code before the first citation or after the last is
                    ' discarded. The code is rebuilt from the fixed header set above.
                    sFound = System.Text.RegularExpressions.Regex.Match(sFound, "(<MedCite.*</MedCite>)").Groups(1).Value
                    ' The code starts with <MedCite, so Split yields an empty first piece:
                    ' "<MedCite>A</MedCite><MedCite>B</MedCite>" gives "", ">A</MedCite>" and
                    ' ">B</MedCite>". Empty pieces are skipped, and the prefix is put back on the
                    ' rest.
                    aFields = System.Text.RegularExpressions.Regex.Split(sFound, "<MedCite")
                    For Each sCite In aFields
                        If sCite <> "" Then
                            sCite = "<MedCite" + sCite
                            sFoundAU1 = System.Text.RegularExpressions.Regex.Match(sCite, "<AU1>(.*)</AU1>").Groups(1).Value
                            If System.Text.RegularExpressions.Regex.IsMatch(sFoundAU1, ",") Then
                                ' The greedy match keeps the text up to the last comma, so "Smith,
                                ' J" becomes "Smith"; a name with no comma is kept whole.
                                sFoundAU1 = System.Text.RegularExpressions.Regex.Match(sFoundAU1, "(.*),").Groups(1).Value
                            End If
                            sFoundYR = System.Text.RegularExpressions.Regex.Match(sCite, "<YR>(.*)</YR>").Groups(1).Value
                            sFoundTI = System.Text.RegularExpressions.Regex.Match(sCite, "<TI>(.*)</TI>").Groups(1).Value
                            ' The loop goes on after a match, so a field citing the same reference
                            ' twice loses both copies.
                            If sFoundYR = sYR And sFoundAU1 = sAU1 And sFoundTI = sTI Then
                                sCite = "" 'the reference is removed
                                bOK = True
                            End If
                            sNewCite = sNewCite + sCite
                        End If
                    Next
                    sNewCite = sNewCite + "</FSCite>"
                    ' Leaving here keeps the field code exactly as it was, including any text that
                    ' the rebuild would have dropped.
                    If Not bOK Then Exit Sub 'the reference is not in the field
                    ' The test looks for the literal <MedCite> with its closing bracket, in any
                    ' letter case, among the citations that were kept.
                    If System.Text.RegularExpressions.Regex.IsMatch(sNewCite, "<MedCite>", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                        fld.Code.Text = sNewCite
                    Else
                        ' Deleting the field lowers the field count, which is why callers walk the
                        ' fields from the last one down.
                        fld.Delete()
                    End If
                End If
            End If
        Catch ex As System.Exception
            MyLog("Error...RemoveRefFromField")
        End Try
    End Sub
    ''' <summary>
    ''' The menu entries reuse the toolbar buttons through PerformClick, so both routes run the same
    ''' button handler.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        tsbSave.PerformClick()
    End Sub

    Private Sub LoadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadToolStripMenuItem.Click
        tsbLoad.PerformClick()
    End Sub

    ''' <summary>
    ''' Lets the user pick a reference file, starting in the active document's folder, and passes
    ''' the chosen path to ImportReferenceFile; a cancelled dialog does nothing.
    ''' </summary>
    Private Sub LoadFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadFileToolStripMenuItem.Click
        Try
            Dim ofd As New Windows.Forms.OpenFileDialog
            ofd.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
            ofd.InitialDirectory = Globals.ThisAddIn.Application.ActiveDocument.Path
            If ofd.ShowDialog() = DialogResult.OK Then
                ImportReferenceFile(ofd.FileName)
            End If
        Catch ex As System.Exception
            MyLog("Error...LoadFileToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub AddBlankReferenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBlankReferenceToolStripMenuItem.Click
        tsbAdd.PerformClick()
    End Sub

    ''' <summary>
    ''' Checking all references clears bCheckOnlySelected before StartCheckingPDF runs.
    ''' </summary>
    Private Sub CheckAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAllToolStripMenuItem.Click
        bCheckOnlySelected = False
        StartCheckingPDF()
    End Sub

    ''' <summary>
    ''' The selected row is highlighted and bCheckOnlySelected is set to True before
    ''' StartCheckingPDF runs.
    ''' </summary>
    Private Sub CheckHighlightedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckToolStripMenuItem.Click
        Try
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, pHighlight, cHighlight)
            bCheckOnlySelected = True
            StartCheckingPDF()
        Catch ex As System.Exception
            MyLog("Error...")
        End Try
    End Sub

    Private Sub StopCheckingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopCheckingToolStripMenuItem.Click
        StopCheckingPDF()
    End Sub

    ''' <summary>
    ''' Dispatches a mouse press on the list. The right button opens the context menu, a press on a
    ''' row icon opens its PDF or web target, a press on a heading collapses or expands sections,
    ''' and a press on a reference toggles its highlight, extends a Shift range or starts a drag.
    ''' </summary>
    Private Sub clbDatabase_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles clbDatabase.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                nItemRightClick = clbDatabase.IndexFromPoint(e.X, e.Y)
                ' IndexFromPoint returns 65535 when no row is under the pointer. That value leaves
                ' the selection and the update item as they were, but the menu is still shown.
                If (nItemRightClick >= 0 And nItemRightClick < 10000) Then
                    ' The update entry is enabled only when the row's pPMID property is 1.
                    clbDatabase.SelectedIndex = nItemRightClick
                    If clbDatabase.GetProperty(nItemRightClick, pPMID) = 1 Then
                        UpdateReferenceFromPubmedToolStripMenuItem.Enabled = True
                    Else
                        UpdateReferenceFromPubmedToolStripMenuItem.Enabled = False
                    End If
                End If
                ' The merge entry follows bItemSelectedToMerge, whichever row was clicked.
                If bItemSelectedToMerge = True Then
                    MergeWithSelectionToolStripMenuItem.Enabled = True
                Else
                    MergeWithSelectionToolStripMenuItem.Enabled = False
                End If
                CLBdatabaseMenu.Show(MousePosition)
                ' Exit Try skips the left-button handling, but nLastSelectedIndex is still updated
                ' after the Try block.
                Exit Try
            End If
            ' nIconPressedCode 1 and 2 select the PDF and web actions; any other value falls
            ' through to the row handling below.
            If clbDatabase.nIconPressedCode = 1 Then 'PDF file
                ' Shift picks OpenPDF(False), and no Shift picks OpenPDF(True).
                If (ModifierKeys And Keys.Shift) <> 0 Then
                    OpenPDF(False)
                Else
                    OpenPDF(True)
                End If
            ElseIf clbDatabase.nIconPressedCode = 2 Then 'Web file
                ' Masking with Shift Or Control and comparing to one key means that key alone, and
                ' Alt does not matter. Shift alone gives OpenWeb(False), Control alone
                ' OpenCustomWeb(True), both keys OpenCustomWeb(False), and neither OpenWeb(True).
                ' Both custom cases also call CopyPath.
                If (ModifierKeys And (Keys.Shift Or Keys.Control)) = Keys.Shift Then
                    OpenWeb(False)
                ElseIf (ModifierKeys And (Keys.Shift Or Keys.Control)) = Keys.Control Then
                    OpenCustomWeb(True)
                    CopyPath()
                ElseIf ((ModifierKeys And Keys.Control) <> 0) And ((ModifierKeys And Keys.Shift) <> 0) Then
                    OpenCustomWeb(False)
                    CopyPath()
                Else
                    OpenWeb(True)
                End If
            Else
                Dim itemSelected As Integer
                itemSelected = clbDatabase.IndexFromPoint(e.X, e.Y)
                ' pNotHeading 0 marks a heading row; a plain click on a heading without Shift or
                ' Control changes nothing.
                If clbDatabase.GetProperty(itemSelected, pNotHeading) = 0 Then 'a section heading
                    If (ModifierKeys And Keys.Shift) <> 0 Then
                        ' Shift on a heading first tags the heading and its rows up to the next
                        ' heading with 2, then turns each 2 into 0 and every other row into 1.
                        ' With headings at rows 0 and 4 and a Shift-click on row 4, rows 4 to the
                        ' end get 0 and rows 0 to 3 get 1.
                        clbDatabase.SetProperty(itemSelected, pHeadingCollapse, 2)
                        For i As Integer = itemSelected + 1 To clbDatabase.Items.Count - 1
                            If clbDatabase.GetProperty(i, pNotHeading) = 0 Then Exit For
                            clbDatabase.SetProperty(i, pHeadingCollapse, 2)
                        Next
                        For i As Integer = 0 To clbDatabase.Items.Count - 1
                            If clbDatabase.GetProperty(i, pHeadingCollapse) = 2 Then
                                clbDatabase.SetProperty(i, pHeadingCollapse, 0)
                            Else
                                clbDatabase.SetProperty(i, pHeadingCollapse, 1)
                            End If
                        Next
                    ElseIf (ModifierKeys And Keys.Control) <> 0 Then
                        ' Control toggles only this section: a heading value above 0 sets the
                        ' heading and its rows to 0, otherwise all of them to 1.
                        Dim nlevel As Byte
                        If clbDatabase.GetProperty(itemSelected, pHeadingCollapse) > 0 Then
                            nlevel = 0
                        Else
                            nlevel = 1
                        End If
                        clbDatabase.SetProperty(itemSelected, pHeadingCollapse, nlevel)
                        For i As Integer = itemSelected + 1 To clbDatabase.Items.Count - 1
                            If clbDatabase.GetProperty(i, pNotHeading) = 0 Then Exit For
                            clbDatabase.SetProperty(i, pHeadingCollapse, nlevel)
                        Next
                    End If
                ElseIf (ModifierKeys And Keys.Control) <> 0 Then
                    ' Control on a reference row toggles its highlight between cHighlight and 0.
                    If clbDatabase.GetProperty(itemSelected, pNotHeading) = 1 Then 'a reference
                        If clbDatabase.GetProperty(itemSelected, pHighlight) = cHighlight Then
                            clbDatabase.SetProperty(itemSelected, pHighlight, 0)
                        Else
                            clbDatabase.SetProperty(itemSelected, pHighlight, cHighlight)
                        End If
                    End If
                ElseIf (ModifierKeys And Keys.Shift) <> 0 Then
                    ' Shift marks the range between the previous anchor nLastSelectedIndex and the
                    ' current selection, lower index first; equal indices do nothing.
                    If clbDatabase.SelectedIndex > nLastSelectedIndex Then
                        SelectShiftKey(nLastSelectedIndex, clbDatabase.SelectedIndex)
                    ElseIf clbDatabase.SelectedIndex < nLastSelectedIndex Then
                        SelectShiftKey(clbDatabase.SelectedIndex, nLastSelectedIndex)
                    End If
                Else
                    ' itemFromIndex is the shared drag source. The selection handler is called
                    ' directly before the index is set again.
                    itemFromIndex = itemSelected
                    clbDatabase_SelectedIndexChanged(sender, e)
                    clbDatabase.SelectedIndex = itemFromIndex
                    ' The row property and the negated flag are combined with a bitwise And. A
                    ' reference row gives 1, and with bDisableDragDrop False the right side is the
                    ' numeric True, so the result is nonzero. With the flag True the right side is
                    ' 0, and no drag starts.
                    If (itemFromIndex >= 0) AndAlso (clbDatabase.GetProperty(itemFromIndex, pNotHeading) And (Not bDisableDragDrop)) Then
                        ' DoDragDrop does not return until the drop ends, so nLastSelectedIndex
                        ' below is set after any drop handling.
                        clbDatabase.DoDragDrop(clbDatabase.Items(itemFromIndex), DragDropEffects.Move)
                    End If
                End If
            End If
        Catch ex As System.Exception
            MyLog("Error...clbDatabase_MouseDown")
        End Try
        ' This runs after every branch, including the right-click and error paths, so the next
        ' Shift press uses this row as its anchor.
        nLastSelectedIndex = clbDatabase.SelectedIndex
    End Sub
    ''' <summary>
    ''' Sets the highlight of every reference row from nFrom to nTo inclusive, skipping headings;
    ''' nFrom must not exceed nTo. If row nFrom is already highlighted, the whole range is cleared
    ''' to 0; otherwise it is set to 7, so a range starting on a marked row unmarks it.
    ''' </summary>
    Public Sub SelectShiftKey(ByRef nFrom As Integer, ByRef nTo As Integer)
        Dim nlevel As Byte, i As Integer
        Try
            nlevel = 7
            If clbDatabase.GetProperty(nFrom, pHighlight) = cHighlight Then
                nlevel = 0
            Else
                nlevel = 7
            End If
            For i = nFrom To nTo
                If clbDatabase.GetProperty(i, pNotHeading) = 1 Then
                    clbDatabase.SetProperty(i, pHighlight, nlevel)
                End If
            Next
        Catch ex As System.Exception
            MyLog("error...SelectShiftKey")
        End Try
    End Sub
    ''' <summary>
    ''' Each drag over the list allows a move and records the row under the pointer in itemToIndex.
    ''' The drag coordinates are in screen space, so PointToClient converts them before
    ''' IndexFromPoint.
    ''' </summary>
    Private Sub clbDatabase_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles clbDatabase.DragOver
        Try
            e.Effect = DragDropEffects.Move
            itemToIndex = clbDatabase.IndexFromPoint(clbDatabase.PointToClient(New Point(e.X, e.Y)))
        Catch ex As System.Exception
            MyLog("Error...clbDatabase_DragOver")
        End Try
    End Sub
    ''' <summary>
    ''' Merges the reference at itemFromIndex into the one at itemTargetIndex through the
    ''' MergeReference dialog, whose top boxes show the target and bottom boxes the source. On OK,
    ''' the target record takes the top boxes' text and the source row is removed. Each document
    ''' citation matching either the source or the target's old values is then replaced by the
    ''' merged record.
    ''' </summary>
    Public Sub MergeReference(ByVal itemFromIndex As Integer, ByVal itemTargetIndex As Integer, ByVal _bTrackRev As Boolean)
        Try
            Dim nIncrement As Integer
            ' Removing a source above the target lowers the target's index by one. With source 2
            ' and target 5, the merged record ends at index 4, so nIncrement is 1 in that case and
            ' 0 otherwise.
            nIncrement = IIf(itemFromIndex < itemTargetIndex, 1, 0)
            Dim mr As New MergeReference()
            Dim sCite As String, sNewCite As String
            ' mr.sAU1, mr.sYR and mr.sTI keep the target's values before editing, and they are
            ' used later to find its old citations.
            sCite = sDB(itemTargetIndex)
            'fill the top window with the merged reference
            mr.sAU1 = System.Text.RegularExpressions.Regex.Match(sCite, "<AU1>(.*)</AU1>").Groups(1).Value
            mr.sYR = System.Text.RegularExpressions.Regex.Match(sCite, "<YR>(.*)</YR>").Groups(1).Value
            mr.sTI = System.Text.RegularExpressions.Regex.Match(sCite, "<TI>(.*)</TI>").Groups(1).Value
            mr.sVO = System.Text.RegularExpressions.Regex.Match(sCite, "<VO>(.*)</VO>").Groups(1).Value
            mr.sPG = System.Text.RegularExpressions.Regex.Match(sCite, "<PG>(.*)</PG>").Groups(1).Value
            mr.sPMID = System.Text.RegularExpressions.Regex.Match(sCite, "<PMID>(.*)</PMID>").Groups(1).Value
            mr.sJN = System.Text.RegularExpressions.Regex.Match(sCite, "<JN>(.*)</JN>").Groups(1).Value
            mr.sAUs = System.Text.RegularExpressions.Regex.Match(sCite, "<AUS>(.*)</AUS>").Groups(1).Value
            mr.sNotes = System.Text.RegularExpressions.Regex.Match(sCite, "<Notes>(.*)</Notes>").Groups(1).Value
            mr.sHead = System.Text.RegularExpressions.Regex.Match(sCite, "<Head>(.*)</Head>").Groups(1).Value
            mr.rtbAU12.Text = mr.sAU1
            mr.rtbTI2.Text = mr.sTI
            mr.rtbYR2.Text = mr.sYR
            mr.rtbVO2.Text = mr.sVO
            mr.rtbPG2.Text = mr.sPG
            mr.rtbPMID2.Text = mr.sPMID
            mr.rtbJN2.Text = mr.sJN
            mr.rtbAUs2.Text = mr.sAUs
            mr.rtbNotes2.Text = mr.sNotes
            mr.rtbHeadings2.Text = mr.sHead
            'fill the bottom window with the author to delete
            sCite = sDB(itemFromIndex)
            mr.rtbAU1.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<AU1>(.*)</AU1>").Groups(1).Value
            mr.rtbTI.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<TI>(.*)</TI>").Groups(1).Value
            mr.rtbYR.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<YR>(.*)</YR>").Groups(1).Value
            mr.rtbVO.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<VO>(.*)</VO>").Groups(1).Value
            mr.rtbPG.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<PG>(.*)</PG>").Groups(1).Value
            mr.rtbPMID.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<PMID>(.*)</PMID>").Groups(1).Value
            mr.rtbJN.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<JN>(.*)</JN>").Groups(1).Value
            mr.rtbAUs.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<AUS>(.*)</AUS>").Groups(1).Value
            mr.rtbNotes.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<Notes>(.*)</Notes>").Groups(1).Value
            mr.rtbHeadings.Text = System.Text.RegularExpressions.Regex.Match(sCite, "<Head>(.*)</Head>").Groups(1).Value
            ' Cancelling leaves the list, sDB and the document unchanged.
            If mr.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                'Change item in index 'itemTargetIndex' by the result
                sCite = sDB(itemTargetIndex)
                Dim sA As String = mr.rtbAU12.Text
                ' Each Replace rewrites a tag only if the target record already has it, so a box
                ' whose tag is absent from the record is not added.
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<AU1>.*</AU1>", "<AU1>" & sA & "</AU1>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<TI>.*</TI>", "<TI>" & mr.rtbTI2.Text & "</TI>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<YR>.*</YR>", "<YR>" & mr.rtbYR2.Text & "</YR>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<VO>.*</VO>", "<VO>" & mr.rtbVO2.Text & "</VO>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<PG>.*</PG>", "<PG>" & mr.rtbPG2.Text & "</PG>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<PMID>.*</PMID>", "<PMID>" & mr.rtbPMID2.Text & "</PMID>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<JN>.*</JN>", "<JN>" & mr.rtbJN2.Text & "</JN>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<AUS>.*</AUS>", "<AUS>" & mr.rtbAUs2.Text & "</AUS>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<Notes>.*</Notes>", "<Notes>" & mr.rtbNotes2.Text & "</Notes>")
                sCite = System.Text.RegularExpressions.Regex.Replace(sCite, "<Head>.*</Head>", "<Head>" & mr.rtbHeadings2.Text & "</Head>")
                If System.Text.RegularExpressions.Regex.IsMatch(sA, ",") Then 'strip any initials
                    ' The non-greedy match keeps the text up to the first comma, so "Smith, J, Jr"
                    ' gives "Smith". The list text then reads, for example, "[2001 Smith] Title".
                    sA = System.Text.RegularExpressions.Regex.Match(sA, "(.*?),").Groups(1).Value
                End If
                bInternalChange = False
                clbDatabase.SetText(itemTargetIndex, "[" & mr.rtbYR2.Text & " " & sA & "] " & mr.rtbTI2.Text)
                ' sDB is updated before the source is removed, while itemTargetIndex still points
                ' at the target.
                sDB(itemTargetIndex) = sCite
                ' The list and sDB lose the source at the same index to stay aligned.
                clbDatabase.Items.RemoveAt(itemFromIndex)
                sDB.RemoveAt(itemFromIndex)
                bInternalChange = True
                'treat the citations that have been tagged for the deleted reference
                Dim Nau1 As String, Ntitle As String, Nyear As String
                Dim Oau1 As String, Otitle As String, Oyear As String
                Dim _doc As Microsoft.Office.Interop.Word.Document
                ' The O values come from the target before editing, and the N values from the
                ' bottom boxes as they read when the dialog closed.
                sA = mr.sAU1
                If System.Text.RegularExpressions.Regex.IsMatch(sA, ",") Then 'strip any initials
                    sA = System.Text.RegularExpressions.Regex.Match(sA, "(.*?),").Groups(1).Value
                End If
                Oau1 = sA
                Otitle = mr.sTI
                Oyear = mr.sYR
                sA = mr.rtbAU1.Text
                If System.Text.RegularExpressions.Regex.IsMatch(sA, ",") Then 'strip any initials
                    sA = System.Text.RegularExpressions.Regex.Match(sA, "(.*?),").Groups(1).Value
                End If
                Nau1 = sA
                Ntitle = mr.rtbTI.Text
                Nyear = mr.rtbYR.Text
                Dim app As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
                _doc = app.ActiveDocument
                ' The document's setting is saved and tracking is turned off, so the rewritten
                ' fields are not recorded as tracked changes; the caller's argument is replaced.
                _bTrackRev = _doc.TrackRevisions
                _doc.TrackRevisions = False
                Try
                    Dim sCurrentfield As String
                    Dim aFields() As String
                    Dim prefix As String
                    Dim bOK As Boolean
                    Dim fld As Field
                    Dim sFoundYR, sFoundAU1, sFoundTI As String
                    sCurrentfield = ""
                    prefix = "" + vbCrLf
                    ' This Exit Sub still runs the inner Finally, but it skips the selection
                    ' update and mr.Dispose below.
                    If _doc.Fields.Count = 0 Then Exit Sub
                    ' Fields are only rewritten here, never deleted, so a forward For Each is
                    ' enough.
                    For Each fld In _doc.Fields
                        'loop through fields
                        If Not IsNothing(fld.Code.Text) Then
                            bOK = False
                            sNewCite = " ADDIN FS.CITE <FSCite>"
                            sCurrentfield = fld.Code.Text
                            If System.Text.RegularExpressions.Regex.IsMatch(sCurrentfield, "FS.CITE") Then
                                If System.Text.RegularExpressions.Regex.IsMatch(sCurrentfield, "<MedCite") Then
                                    sCurrentfield = System.Text.RegularExpressions.Regex.Match(sCurrentfield, "(<MedCite.*</MedCite>)").Groups(1).Value
                                    ' Pieces are compared without the <MedCite prefix that Split
                                    ' removed, and the prefix is restored only for pieces that are
                                    ' kept.
                                    aFields = System.Text.RegularExpressions.Regex.Split(sCurrentfield, "<MedCite")
                                    For Each sCite In aFields
                                        If sCite <> "" Then
                                            sFoundAU1 = System.Text.RegularExpressions.Regex.Match(sCite, "<AU1>(.*)</AU1>").Groups(1).Value
                                            If System.Text.RegularExpressions.Regex.IsMatch(sFoundAU1, ",") Then
                                                sFoundAU1 = System.Text.RegularExpressions.Regex.Match(sFoundAU1, "(.*?),").Groups(1).Value
                                            End If
                                            sFoundYR = System.Text.RegularExpressions.Regex.Match(sCite, "<YR>(.*)</YR>").Groups(1).Value
                                            sFoundTI = System.Text.RegularExpressions.Regex.Match(sCite, "<TI>(.*)</TI>").Groups(1).Value
                                            ' A citation matching either the source or the
                                            ' target's old surname, year and title is replaced
                                            ' whole by the merged record, read from sDB at its
                                            ' index after the removal.
                                            If (sFoundYR = Nyear And sFoundAU1 = Nau1 And sFoundTI = Ntitle) Or (sFoundYR = Oyear And sFoundAU1 = Oau1 And sFoundTI = Otitle) Then
                                                sCite = sDB(itemTargetIndex - nIncrement)
                                                bOK = True
                                            Else
                                                sCite = "<MedCite" + sCite
                                            End If
                                            sNewCite = sNewCite + sCite
                                        End If
                                    Next
                                    sNewCite = sNewCite + "</FSCite>"
                                    ' The field code is written only when something was replaced,
                                    ' so other fields keep their original text.
                                    If bOK Then fld.Code.Text = sNewCite
                                End If
                            End If
                        End If
                    Next
                    ' Selects the merged row at its shifted index.
                    clbDatabase.SelectedIndex = itemTargetIndex - nIncrement
                Catch ex As System.Exception
                    MyLog("Error...MergeReference_1")
                Finally
                    _doc.TrackRevisions = _bTrackRev
                End Try
            End If
            ' Reached after either dialog result, unless the document has no fields or an error
            ' escapes.
            mr.Dispose()
        Catch ex As System.Exception
            MyLog("Error...MergeReference")
        End Try
    End Sub
End Class
