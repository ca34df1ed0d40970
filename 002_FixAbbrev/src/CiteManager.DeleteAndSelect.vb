' Handles the reference list's context menu and mouse presses, and removes references from Word
' citation fields. A value of 7 in an item's HighlightColorIndex marks it as chosen: the delete
' actions first mark the right-clicked item with 7, then act on every item so marked. The list
' items and the sDB strings are kept index-aligned, so each removal deletes at the same index in
' both, and RemoveRefFromField reads an entry's text from sDB by list index. clbDatabase_MouseDown
' records nItemRightClick and nLastSelectedIndex for the menu handlers and Shift presses, and
' itemFromIndex with itemToIndex for dragging.
Imports Winforms = System.Windows.Forms
Imports Microsoft.Office.Tools.Word
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions
Imports System.IO

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Clears the marks both in the list and in the results of the document's fields; the tracking
    ''' flag passed here is replaced inside RemoveAllHighlightInDoc by the document's own setting.
    ''' </summary>
    Private Sub BothToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BothToolStripMenuItem.Click
        RemoveAllHighlightInList()
        RemoveAllHighlightInDoc(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)

    End Sub
    ''' <summary>
    ''' Sets every item's HighlightColorIndex to 0 and clears bItemSelectedToMerge; an exception
    ''' part way through is logged and leaves the later items and the merge flag as they were.
    ''' </summary>
    Sub RemoveAllHighlightInList()
        Try
            For nIndex = 0 To clbDatabase.Items.Count - 1
                clbDatabase.SetProperty(nIndex, CustomCheckedListBox.DataIndex.HighlightColorIndex, 0)
            Next
            bItemSelectedToMerge = False
        Catch ex As Exception
            MyLog("Error...RemoveAllHighlightInList")
        End Try
    End Sub
    ''' <summary>
    ''' Turns revision tracking off while clearing field highlights, so the formatting changes are
    ''' not recorded as revisions, and restores it in Finally even if the loop fails. The parameter
    ''' is overwritten with the document's current setting before use, so the caller's value has no
    ''' effect.
    ''' </summary>
    Sub RemoveAllHighlightInDoc(ByVal _bTrackRev As Boolean)
        Dim doc As Document
        doc = Globals.ThisAddIn.Application.ActiveDocument
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try
            ''''
            '''' remove highlightColorIndex for each field
            Dim fld As Microsoft.Office.Interop.Word.Field
            Try
                ' Clears the highlight of each field's result range; the first failing field stops
                ' the loop and the fields after it keep their highlight.
                For Each fld In doc.Fields
                    fld.Result.HighlightColorIndex = 0
                Next
            Catch ex As Exception
                MyLog("Error...RemoveAllHighlightInDoc")
            End Try
        Finally
            doc.TrackRevisions = _bTrackRev
        End Try

    End Sub
    Private Sub FromThisListToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromThisListToolStripMenuItem.Click
        Try


            ' The right-clicked item is marked too, so the action covers it along with any items
            ' already marked by Ctrl or Shift presses.
            clbDatabase.SetProperty(nItemRightClick, CustomCheckedListBox.DataIndex.HighlightColorIndex, 7)
            ' Walking from the end keeps the indices of unvisited items valid after a removal;
            ' e.g. with items 1 and 3 marked among 0 to 4, removing 3 first leaves item 1 at the
            ' same index.
            For i = clbDatabase.Items.Count - 1 To 0 Step -1

                If clbDatabase.GetProperty(i, CustomCheckedListBox.DataIndex.HighlightColorIndex) = 7 Then
                    ' bInternalChange is False only during the list removal and is left True
                    ' afterwards, whatever it was before; sDB loses the same index so the two stay
                    ' aligned.
                    bInternalChange = False
                    clbDatabase.Items.RemoveAt(i)
                    bInternalChange = True
                    sDB.RemoveAt(i)
                End If
            Next
        Catch ex As Exception
            MyLog("Error...FromThisListToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub FromDocumentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromDocumentToolStripMenuItem.Click
        Try


            ' Only the document fields change here; the list items stay and keep their mark of 7.
            clbDatabase.SetProperty(nItemRightClick, CustomCheckedListBox.DataIndex.HighlightColorIndex, 7)
            For i = clbDatabase.Items.Count - 1 To 0 Step -1

                If clbDatabase.GetProperty(i, CustomCheckedListBox.DataIndex.HighlightColorIndex) = 7 Then
                    DeleteRefInDocument(i, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                End If
            Next
        Catch ex As Exception
            MyLog("Error...FromDocumentToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub FromBothToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromBothToolStripMenuItem.Click
        Try


            clbDatabase.SetProperty(nItemRightClick, CustomCheckedListBox.DataIndex.HighlightColorIndex, 7)
            For i = clbDatabase.Items.Count - 1 To 0 Step -1

                If clbDatabase.GetProperty(i, CustomCheckedListBox.DataIndex.HighlightColorIndex) = 7 Then
                    ' The document pass must come before the sDB removal, because
                    ' RemoveRefFromField reads the entry's text from sDB(i).
                    DeleteRefInDocument(i, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                    bInternalChange = False
                    clbDatabase.Items.RemoveAt(i)
                    bInternalChange = True
                    sDB.RemoveAt(i)
                End If
            Next
        Catch ex As Exception
            MyLog("Error...FromBothToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Removes list entry nIndex from every citation field in the active document with revision
    ''' tracking off. As in RemoveAllHighlightInDoc, the parameter is replaced by the document's own
    ''' setting, which Finally restores.
    ''' </summary>
    Sub DeleteRefInDocument(ByVal nIndex As Integer, ByVal _bTrackRev As Boolean)
        Dim app As Microsoft.Office.Interop.Word.Application
        app = Globals.ThisAddIn.Application
        Dim doc As Document
        doc = app.ActiveDocument
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try
            '''
            ''' Select the field, then call RemoveRefFromField()
            Dim fld As Microsoft.Office.Interop.Word.Field
            Try
                If doc.Fields.Count = 0 Then
                    ' Leaving here still runs the outer Finally, so tracking is restored.
                    Exit Sub
                End If
                ' An exception in any field stops the loop, so later fields keep the reference. The walk
                ' is backwards, so a field deleted here does not shift the ones still to come.
                For nField As Integer = doc.Fields.Count To 1 Step -1
                    fld = doc.Fields(nField)
                    RemoveRefFromField(fld, nIndex)
                Next
            Catch ex As Exception
                MyLog("Error...DeleteRefInDocument")
            End Try
        Finally
            doc.TrackRevisions = _bTrackRev
        End Try

    End Sub
    ''' <summary>
    ''' Unlike DeleteRefInDocument, this works only on the fields inside the current selection and
    ''' does not turn revision tracking off, so its edits follow the document's tracking setting.
    ''' </summary>
    Private Sub SelectedFromDocumentSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectedFromDocumentSelectionToolStripMenuItem.Click
        Try
            Dim sele As Selection
            sele = Globals.ThisAddIn.Application.Selection
            ' With no fields selected it returns before marking the right-clicked item.
            If sele.Fields.Count = 0 Then
                Exit Sub
            End If

            clbDatabase.SetProperty(nItemRightClick, CustomCheckedListBox.DataIndex.HighlightColorIndex, 7)
            Dim fld As Microsoft.Office.Interop.Word.Field
            ' The list itself is not changed here, so a forward walk over it is enough.
            For nIndex = 0 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(nIndex, CustomCheckedListBox.DataIndex.HighlightColorIndex) = 7 Then
                    '''
                    ''' Select the field, then call RemoveRefFromField()
                    For nField As Integer = sele.Fields.Count To 1 Step -1
                        fld = sele.Fields(nField)
                        RemoveRefFromField(fld, nIndex)
                    Next
                End If
            Next
        Catch ex As Exception
            MyLog("Error...SelectedFromDocumentSelectionToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the citations in one field that match list entry nIndex by first author, year and
    ''' title, and rewrites the field without them. The entry's AU1, YR and TI are read from its sDB
    ''' text; the patterns are greedy, so each takes everything from the first opening tag to the
    ''' last closing tag.
    ''' </summary>
    Sub RemoveRefFromField(ByRef fld As Microsoft.Office.Interop.Word.Field, ByVal nIndex As Integer)
        Try
            Dim db As String
            db = sDB(nIndex)
            Dim au, yr, ti, tmpStr As String
            au = Regex.Match(db, "<AU1>(.*)</AU1>").Groups(1).Value
            ' Cut at its last comma, as each found first author is below.
            au = Regex.Replace(au, "(.*),.*", "$1")
            yr = Regex.Match(db, "<YR>(.*)</YR>").Groups(1).Value
            ti = Regex.Match(db, "<TI>(.*)</TI>").Groups(1).Value
            Dim sCode As String
            sCode = ""
            Dim sLineBreak As String
            sLineBreak = vbCrLf
            Dim workStr As String
            Dim IsFound As Boolean
            IsFound = False
            workStr = " ADDIN FS.CITE <FSCite>"
            sCode = fld.Code.Text

            ' A field whose code lacks FS.CITE or any <MedCite is left unchanged.
            If Regex.IsMatch(sCode, "FS.CITE") = True Then

                If Regex.IsMatch(sCode, "<MedCite") = True Then
                    '''
                    ''' Extract from the first <MedCite> to the last </MedCite>
                    sCode = Regex.Match(sCode, "(<MedCite.*</MedCite>)").Groups(1).Value

                    '''
                    ''' split  here
                    Dim arr(), str As String
                    ' The trimmed code starts with <MedCite, so the first piece is empty and
                    ' skipped; every other piece gets its prefix back and holds one citation up to
                    ' the next one.
                    arr = Regex.Split(sCode, "<MedCite")
                    For Each str In arr
                        If str = "" Then
                            '''
                            ''' do nothing
                        Else
                            str = "<MedCite" & str

                            tmpStr = Regex.Match(str, "<AU1>(.*)</AU1>").Groups(1).Value
                            If Regex.IsMatch(tmpStr, ",") Then
                                ' The greedy pattern keeps everything before the last comma, e.g.
                                ' "Smith, J" gives "Smith" and "Smith, J, K" gives "Smith, J";
                                ' that is compared with the list entry's AU1, cut the same way above.
                                tmpStr = Regex.Match(tmpStr, "(.*),").Groups(1).Value
                            End If

                            Dim _yr, _ti As String
                            _yr = Regex.Match(str, "<YR>(.*)</YR>").Groups(1).Value
                            _ti = Regex.Match(str, "<TI>(.*)</TI>").Groups(1).Value
                            ' Every matching piece is dropped, so a citation repeated in one field
                            ' is removed each time; the others are appended to workStr after the
                            ' fixed prefix.
                            If _yr = yr And tmpStr = au And _ti = ti Then
                                str = ""
                                IsFound = True
                            End If
                            workStr = workStr & str
                        End If
                    Next
                    ' When a match was found, the field code is rebuilt from only the fixed
                    ' prefix, the kept citations and this closing tag, so nothing else from the
                    ' old code is carried over. E.g. a field citing A and B, with the entry
                    ' matching A, becomes " ADDIN FS.CITE <FSCite>" followed by B's citation and
                    ' "</FSCite>".
                    workStr &= "</FSCite>"
                    If IsFound = True Then
                        ' The test looks for the literal text <MedCite> ignoring case; when none
                        ' remains, the whole field is deleted, and when nothing matched, the field
                        ' is untouched.
                        If Regex.IsMatch(workStr, "<MedCite>", System.Text.RegularExpressions.RegexOptions.IgnoreCase) = True Then
                            fld.Code.Text = workStr
                        Else
                            '''
                            ''' if no reference found, delete the field.
                            fld.Delete()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MyLog("Error...RemoveRefFromField")
        End Try


    End Sub

    ''' <summary>
    ''' Save, Load and Add blank reference run the matching toolbar buttons' Click handlers through
    ''' PerformClick, so menu and toolbar share one code path.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        tsbSave.PerformClick()


    End Sub

    Private Sub LoadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadToolStripMenuItem.Click
        tsbLoad.PerformClick()
    End Sub

    Private Sub LoadFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadFileToolStripMenuItem.Click
        Try


            ' The dialog starts in the active document's folder; on Cancel nothing is imported.
            Dim fld As New OpenFileDialog
            fld.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
            fld.InitialDirectory = Globals.ThisAddIn.Application.ActiveDocument.Path
            If fld.ShowDialog() = Winforms.DialogResult.OK Then

                ImportReferenceFile(fld.FileName)
            End If
        Catch ex As Exception
            MyLog("Error...LoadFileToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub AddBlankReferenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBlankReferenceToolStripMenuItem.Click
        tsbAdd.PerformClick()
    End Sub

    Private Sub CheckAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAllToolStripMenuItem.Click
        ' The flag is set before StartCheckingPDF runs: False here, and True in the highlighted
        ' variant, which also marks the selected item with 7.
        bCheckOnlySelected = False
        StartCheckingPDF()
    End Sub

    Private Sub CheckHighlightedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckToolStripMenuItem.Click
        Try
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, CustomCheckedListBox.DataIndex.HighlightColorIndex, 7)
            bCheckOnlySelected = True

            StartCheckingPDF()
        Catch ex As Exception
            MyLog("Error...")
        End Try
    End Sub

    Private Sub StopCheckingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopCheckingToolStripMenuItem.Click
        StopCheckingPDF()
    End Sub


    ''' <summary>
    ''' A right press opens the list menu; a press on an item's icon (nIconPressedCode 1 or 2) opens
    ''' its PDF or web page; any other press sets merge marks, toggles a mark, extends a marked
    ''' range or starts a drag, depending on the item's HasCode property and the Ctrl and Shift
    ''' keys.
    ''' </summary>
    Private Sub clbDatabase_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles clbDatabase.MouseDown
        Try
            If e.Button = Winforms.MouseButtons.Right Then
                nItemRightClick = clbDatabase.IndexFromPoint(e.X, e.Y)
                ' Only indices 0 to 9999 move the selection and set the update item; the menu
                ' opens in any case.
                If nItemRightClick >= 0 And nItemRightClick < 10000 Then
                    clbDatabase.SelectedIndex = nItemRightClick
                    ' The update item is enabled only when the item's IsHighlighted property is 1.
                    If clbDatabase.GetProperty(nItemRightClick, CustomCheckedListBox.DataIndex.IsHighlighted) = 1 Then
                        UpdateReferenceFromPubmedToolStripMenuItem.Enabled = True
                    Else
                        UpdateReferenceFromPubmedToolStripMenuItem.Enabled = False
                    End If
                End If
                If bItemSelectedToMerge Then
                    MergeWithSelectionToolStripMenuItem.Enabled = True
                Else
                    MergeWithSelectionToolStripMenuItem.Enabled = False
                End If
                ' The menu opens at the cursor's screen position even when the press missed every
                ' item.
                CLBdatabaseMenu.Show(Winforms.Control.MousePosition)
            ElseIf clbDatabase.nIconPressedCode = 1 Then
                ' Shift opens the PDF with False, any other key state with True.
                If (Winforms.Control.ModifierKeys And Winforms.Keys.Shift) <> 0 Then
                    OpenPDF(False)
                Else
                    OpenPDF(True)
                End If
            ElseIf clbDatabase.nIconPressedCode = 2 Then
                ' Only Shift and Ctrl are tested, so Alt is ignored: Shift alone gives
                ' OpenWeb(False), Ctrl alone OpenCustomWeb(True), both OpenCustomWeb(False), and
                ' neither OpenWeb(True); each custom-web case also calls CopyPath.
                If (Winforms.Control.ModifierKeys And (Winforms.Keys.Shift Or Winforms.Keys.Control)) = Winforms.Keys.Shift Then
                    OpenWeb(False)
                Else
                    If (Winforms.Control.ModifierKeys And (Winforms.Keys.Shift Or Winforms.Keys.Control)) = Winforms.Keys.Control Then
                        OpenCustomWeb(True)
                        CopyPath()

                    ElseIf Winforms.Control.ModifierKeys And Winforms.Keys.Control And (Winforms.Control.ModifierKeys And Winforms.Keys.Shift) <> 0 Then
                        OpenCustomWeb(False)
                        CopyPath()
                    Else
                        OpenWeb(True)
                    End If
                End If
            Else
                Dim n2, n As Integer
                n = clbDatabase.IndexFromPoint(e.X, e.Y)
                ' An item with HasCode 0 heads a group running down to the next HasCode 0 item;
                ' presses on it set StartingMerge on the whole group.
                If clbDatabase.GetProperty(n, CustomCheckedListBox.DataIndex.HasCode) = 0 Then

                    If (Winforms.Control.ModifierKeys And Winforms.Keys.Shift) <> 0 Then
                        ' Shift marks the group with 2, then a second pass sets the group to 0 and
                        ' every other item to 1. E.g. with HasCode 0,1,1,0,1 and a press on item
                        ' 0, items 0 to 2 end with 0, and items 3 and 4 with 1.
                        clbDatabase.SetProperty(n, CustomCheckedListBox.DataIndex.StartingMerge, 2)
                        For n2 = n + 1 To clbDatabase.Items.Count - 1
                            If clbDatabase.GetProperty(n2, CustomCheckedListBox.DataIndex.HasCode) = 0 Then
                                Exit For
                            Else
                                clbDatabase.SetProperty(n2, CustomCheckedListBox.DataIndex.StartingMerge, 2)
                            End If
                        Next

                        For n2 = 0 To clbDatabase.Items.Count - 1
                            If clbDatabase.GetProperty(n2, CustomCheckedListBox.DataIndex.StartingMerge) = 2 Then
                                clbDatabase.SetProperty(n2, CustomCheckedListBox.DataIndex.StartingMerge, 0)
                            Else
                                clbDatabase.SetProperty(n2, CustomCheckedListBox.DataIndex.StartingMerge, 1)
                            End If
                        Next
                    ElseIf (Winforms.Control.ModifierKeys And Winforms.Keys.Control) <> 0 Then
                        Dim nn As Byte
                        ' Ctrl toggles the group: a StartingMerge above 0 on the head sets the
                        ' group to 0, otherwise to 1.
                        If clbDatabase.GetProperty(n, CustomCheckedListBox.DataIndex.StartingMerge) > 0 Then
                            nn = 0
                        Else
                            nn = 1
                        End If
                        clbDatabase.SetProperty(n, CustomCheckedListBox.DataIndex.StartingMerge, nn)
                        For n2 = n + 1 To clbDatabase.Items.Count - 1
                            If clbDatabase.GetProperty(n2, CustomCheckedListBox.DataIndex.HasCode) = 0 Then
                                Exit For
                            Else
                                clbDatabase.SetProperty(n2, CustomCheckedListBox.DataIndex.StartingMerge, nn)
                            End If
                        Next
                    End If
                Else
                    ' Ctrl toggles the mark of 7 on this one item, only when its HasCode is 1.
                    If (Winforms.Control.ModifierKeys And Winforms.Keys.Control) <> 0 Then
                        If clbDatabase.GetProperty(n, CustomCheckedListBox.DataIndex.HasCode) = 1 Then
                            If clbDatabase.GetProperty(n, CustomCheckedListBox.DataIndex.HighlightColorIndex) = 7 Then

                                clbDatabase.SetProperty(n, CustomCheckedListBox.DataIndex.HighlightColorIndex, 0)
                            Else
                                clbDatabase.SetProperty(n, CustomCheckedListBox.DataIndex.HighlightColorIndex, 7)
                            End If
                        End If


                    ElseIf (Winforms.Control.ModifierKeys And Winforms.Keys.Shift) <> 0 Then


                        ' Shift marks the range between the previous press and this one, passing
                        ' the lower index first; pressing the same item again does nothing.
                        If clbDatabase.SelectedIndex > nLastSelectedIndex Then

                            SelectShiftKey(nLastSelectedIndex, clbDatabase.SelectedIndex)
                        ElseIf clbDatabase.SelectedIndex < nLastSelectedIndex Then
                            SelectShiftKey(clbDatabase.SelectedIndex, nLastSelectedIndex)

                        End If

                    Else
                        ' A plain press runs the selection handler directly, selects the pressed
                        ' item, and starts a move drag when its HasCode is non-zero and dragging
                        ' is not disabled; itemFromIndex keeps the source index, and
                        ' clbDatabase_DragOver records the target in itemToIndex.
                        itemFromIndex = n
                        clbDatabase_SelectedIndexChanged(sender, e)
                        clbDatabase.SelectedIndex = itemFromIndex
                        If itemFromIndex >= 0 Then
                            If (clbDatabase.GetProperty(itemFromIndex, CustomCheckedListBox.DataIndex.HasCode) And Not bDisableDragDrop) Then

                                clbDatabase.DoDragDrop(clbDatabase.Items(itemFromIndex), DragDropEffects.Move)
                            End If
                        End If
                    End If
                End If


            End If
        Catch ex As Exception
            MyLog("Error...clbDatabase_MouseDown")
        End Try
        ' This runs outside the Try, so the anchor for the next Shift press is updated after every
        ' press, even one that failed.
        nLastSelectedIndex = clbDatabase.SelectedIndex

    End Sub

    ''' <summary>
    ''' Sets or clears the mark of 7 on every item from nFrom to nTo whose HasCode is 1; the item at
    ''' nFrom decides which, e.g. from 2 to 5 with item 2 marked, items 2 to 5 are cleared.
    ''' MouseDown passes the lower index as nFrom, and an nFrom above nTo runs the loop zero times.
    ''' </summary>
    Public Sub SelectShiftKey(ByRef nFrom As Integer, ByRef nTo As Integer)
        Try


            Dim n2 As Byte
            n2 = 7
            If clbDatabase.GetProperty(nFrom, CustomCheckedListBox.DataIndex.HighlightColorIndex) = 7 Then
                n2 = 0
            Else
                n2 = 7
            End If

            For n = nFrom To nTo
                If clbDatabase.GetProperty(n, CustomCheckedListBox.DataIndex.HasCode) = 1 Then
                    clbDatabase.SetProperty(n, CustomCheckedListBox.DataIndex.HighlightColorIndex, n2)
                End If
            Next
        Catch ex As Exception
            MyLog("error...SelectShiftKey")
        End Try
    End Sub

    Private Sub clbDatabase_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles clbDatabase.DragOver
        Try
            ' Converts the screen position to client coordinates, always allows a move, and stores
            ' the item under the cursor in itemToIndex, which is -1 over empty space.
            e.Effect = DragDropEffects.Move
            itemToIndex = clbDatabase.IndexFromPoint(clbDatabase.PointToClient(New Point(e.X, e.Y)))
        Catch ex As Exception
            MyLog("Error...clbDatabase_DragOver")
        End Try
    End Sub

End Class
