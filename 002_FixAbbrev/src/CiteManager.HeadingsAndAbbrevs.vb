' Event handlers and helpers for the CiteManager user control. The control keeps a reference list
' in clbDatabase and a parallel list sDB of tagged record strings, which must always share the
' same index. Merging records, dragging a record under another heading and renaming a heading each
' edit both lists at that index. They then rewrite the FS.CITE field codes in the active Word
' document, switching TrackRevisions off for the edit and restoring it in a Finally block. The
' abbreviation and journal-name fixes run through Replace, which performs a Word Find/Replace
' starting from the top of the document. A path built from the selected TreeView1 node can be
' copied to the clipboard.
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.CodeDom.Compiler
Imports System.CodeDom
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports System.Windows.Forms


Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region " Declarations "

#End Region

#Region " EditHeading combobox functions "


#End Region

#Region " SubsequentReferences cklistbox functions "

#Region " Merge References "

''' <summary>
''' Shows the MergeReference dialog with the kept record (itemtoindex) and the record to be dropped
''' (itemFromIndex). On OK, the edited kept fields are written back, the dropped row is removed from
''' both lists, and citations of either record in the document are replaced by the merged record.
''' </summary>
Sub MergeReference(ByVal itemFromIndex As Integer, ByVal itemtoindex As Integer, ByVal _bTrackRev As Boolean)
        Try
            Dim i As Integer
            ' i is the shift the kept record undergoes when the dropped row is removed. With from
            ' 3 and to 7, removing row 3 moves the kept record to 6, so later code uses
            ' itemtoindex - i. If from is below to, i is 0.
            i = IIf(itemFromIndex < itemtoindex, 1, 0)

            Dim frmMergeReference As New MergeReference

            ' Each value is a greedy capture within one line, and a missing tag yields an empty
            ' string. The kept record's pre-edit values are also stored in the s* properties, so
            ' the document pass below can still find citations that carry them.
            Dim sDI As String = sDB.Item(itemtoindex)
            ' Put left (to) reference in right items (bottom)
            frmMergeReference.sAU1 = Regex.Match(sDI, "<AU1>(.*)</AU1>").Groups.Item(1).Value
            frmMergeReference.sYR = Regex.Match(sDI, "<YR>(.*)</YR>").Groups.Item(1).Value
            frmMergeReference.sTI = Regex.Match(sDI, "<TI>(.*)</TI>").Groups.Item(1).Value
            frmMergeReference.sVO = Regex.Match(sDI, "<VO>(.*)</VO>").Groups.Item(1).Value
            frmMergeReference.sPG = Regex.Match(sDI, "<PG>(.*)</PG>").Groups.Item(1).Value
            frmMergeReference.sPMID = Regex.Match(sDI, "<PMID>(.*)</PMID>").Groups.Item(1).Value
            frmMergeReference.sJN = Regex.Match(sDI, "<JN>(.*)</JN>").Groups.Item(1).Value
            frmMergeReference.sAUs = Regex.Match(sDI, "<AUS>(.*)</AUS>").Groups.Item(1).Value
            frmMergeReference.sNotes = Regex.Match(sDI, "<Notes>(.*)</Notes>").Groups.Item(1).Value
            frmMergeReference.sHead = Regex.Match(sDI, "<Head>(.*)</Head>").Groups.Item(1).Value
            frmMergeReference.rtbAU12.Text = frmMergeReference.sAU1
            frmMergeReference.rtbTI2.Text = frmMergeReference.sTI
            frmMergeReference.rtbYR2.Text = frmMergeReference.sYR
            frmMergeReference.rtbVO2.Text = frmMergeReference.sVO
            frmMergeReference.rtbPG2.Text = frmMergeReference.sPG
            frmMergeReference.rtbPMID2.Text = frmMergeReference.sPMID
            frmMergeReference.rtbJN2.Text = frmMergeReference.sJN
            frmMergeReference.rtbAUs2.Text = frmMergeReference.sAUs
            frmMergeReference.rtbNotes2.Text = frmMergeReference.sNotes
            frmMergeReference.rtbHeadings2.Text = frmMergeReference.sHead

            ' The dropped record is shown only in the read-only side of the result; its values
            ' serve later as a second match key.
            sDI = sDB.Item(itemFromIndex)
            ' Fill in the right dialog with reference to be deleted
            frmMergeReference.rtbAU1.Text = Regex.Match(sDI, "<AU1>(.*)</AU1>").Groups.Item(1).Value
            frmMergeReference.rtbTI.Text = Regex.Match(sDI, "<TI>(.*)</TI>").Groups.Item(1).Value
            frmMergeReference.rtbYR.Text = Regex.Match(sDI, "<YR>(.*)</YR>").Groups.Item(1).Value
            frmMergeReference.rtbVO.Text = Regex.Match(sDI, "<VO>(.*)</VO>").Groups.Item(1).Value
            frmMergeReference.rtbPG.Text = Regex.Match(sDI, "<PG>(.*)</PG>").Groups.Item(1).Value
            frmMergeReference.rtbPMID.Text = Regex.Match(sDI, "<PMID>(.*)</PMID>").Groups.Item(1).Value
            frmMergeReference.rtbJN.Text = Regex.Match(sDI, "<JN>(.*)</JN>").Groups.Item(1).Value
            frmMergeReference.rtbAUs.Text = Regex.Match(sDI, "<AUS>(.*)</AUS>").Groups.Item(1).Value
            frmMergeReference.rtbNotes.Text = Regex.Match(sDI, "<Notes>(.*)</Notes>").Groups.Item(1).Value
            frmMergeReference.rtbHeadings.Text = Regex.Match(sDI, "<Head>(.*)</Head>").Groups.Item(1).Value

            If frmMergeReference.ShowDialog(Me) = DialogResult.OK Then

                ' Each tagged value is replaced in place, so a tag absent from the stored record
                ' stays absent rather than being added.
                sDI = sDB.Item(itemtoindex)
                Dim aAU1Match As String = frmMergeReference.rtbAU12.Text

                sDI = Regex.Replace(sDI, "<AU1>.*</AU1>", "<AU1>" + aAU1Match + "</AU1>")
                sDI = Regex.Replace(sDI, "<TI>.*</TI>", "<TI>" + frmMergeReference.rtbTI2.Text + "</TI>")
                sDI = Regex.Replace(sDI, "<YR>.*</YR>", "<YR>" + frmMergeReference.rtbYR2.Text + "</YR>")
                sDI = Regex.Replace(sDI, "<VO>.*</VO>", "<VO>" + frmMergeReference.rtbVO2.Text + "</VO>")
                sDI = Regex.Replace(sDI, "<PG>.*</PG>", "<PG>" + frmMergeReference.rtbPG2.Text + "</PG>")
                sDI = Regex.Replace(sDI, "<PMID>.*</PMID>", "<PMID>" + frmMergeReference.rtbPMID2.Text + "</PMID>")
                sDI = Regex.Replace(sDI, "<JN>.*</JN>", "<JN>" + frmMergeReference.rtbJN2.Text + "</JN>")
                sDI = Regex.Replace(sDI, "<AUS>.*</AUS>", "<AUS>" + frmMergeReference.rtbAUs2.Text + "</AUS>")
                sDI = Regex.Replace(sDI, "<Notes>.*</Notes>", "<Notes>" + frmMergeReference.rtbNotes2.Text + "</Notes>")
                sDI = Regex.Replace(sDI, "<Head>.*</Head>", "<Head>" + frmMergeReference.rtbHeadings2.Text + "</Head>")
                ' The list label uses only the first author's text before the first comma. For
                ' example, AU1 "Smith, J" with YR "2001" gives "[2001 Smith] Title".
                If Regex.IsMatch(aAU1Match, ",") Then aAU1Match = Regex.Match(aAU1Match, "(.*?),").Groups.Item(1).Value

                ' The label update and both removals happen while bInternalChange is False. Row
                ' and record are removed at the same index, so clbDatabase and sDB stay aligned.
                bInternalChange = False

                clbDatabase.SetText(itemtoindex, "[" + frmMergeReference.rtbYR2.Text + " " + aAU1Match + "] " + frmMergeReference.rtbTI2.Text)
                sDB.Item(itemtoindex) = sDI

                ' The removal comes after the kept record is written, so itemtoindex still
                ' addressed it during the write.
                clbDatabase.Items.RemoveAt(itemFromIndex)
                sDB.RemoveAt(itemFromIndex)

                bInternalChange = True

                '**********************************************
                '******************************************
                ' Where Fields
                '***********************************************
                '*************************************************


                Dim sAU1 As String = frmMergeReference.sAU1
                ' Both match keys, the kept record's original values and the dropped record's
                ' values, reduce the first author to its text before the first comma. This is the
                ' same form computed for each citation below.
                If Regex.IsMatch(sAU1, ",") Then sAU1 = Regex.Match(sAU1, "(.*?),").Groups.Item(1).Value
                Dim sTI As String = frmMergeReference.sTI
                Dim sYR As String = frmMergeReference.sYR

                Dim sAU11 As String = frmMergeReference.rtbAU1.Text
                If Regex.IsMatch(sAU11, ",") Then sAU11 = Regex.Match(sAU11, "(.*?),").Groups.Item(1).Value
                Dim sTI1 As String = frmMergeReference.rtbTI.Text
                Dim sYR1 As String = frmMergeReference.rtbYR.Text

                Dim app As Word.Application = Globals.ThisAddIn.Application
                Dim doc As Word.Document = app.ActiveDocument
                ' The passed _bTrackRev is overwritten with the document's current setting, which
                ' the Finally block restores. Tracking is off so that the field-code rewrites are
                ' not recorded as revisions.
                _bTrackRev = doc.TrackRevisions
                doc.TrackRevisions = False

                Try
                    Dim sCite As String = ""
                    'Get total tags in this document
                    If doc.Fields.Count = 0 Then
                        Exit Sub
                    End If
                    Dim bNeedsUpdating2 As Boolean
                    Dim wc As Word.Field
                    For Each wc In doc.Fields
                        If Not IsNothing(wc.Code.Text) Then
                            bNeedsUpdating2 = False
                            ' sCntrlFld rebuilds the whole field code from this fixed prefix plus
                            ' each citation piece. It is written back only when at least one piece
                            ' matched.
                            Dim sCntrlFld As String = " ADDIN FS.CITE <FSCite>"
                            sCite = wc.Code.Text
                            If Regex.IsMatch(sCite, "FS.CITE") Then
                                If Regex.IsMatch(sCite, "<MedCite") Then
                                    ' Everything from the first <MedCite to the last </MedCite> is
                                    ' kept. Splitting on "<MedCite" strips that marker from each
                                    ' piece and leaves an empty first element, which the check
                                    ' below skips.
                                    sCite = Regex.Match(sCite, "(<MedCite.*</MedCite>)").Groups(1).Value
                                    Dim sNumbers() As String = Regex.Split(sCite, "<MedCite")
                                    Dim s As String
                                    For Each s In sNumbers
                                        If s <> "" Then

                                            Dim sAU12 As String = Regex.Match(s, "<AU1>(.*)</AU1>").Groups.Item(1).Value
                                            If Regex.IsMatch(sAU12, ",") Then sAU12 = Regex.Match(sAU12, "(.*?),").Groups.Item(1).Value
                                            Dim sYR2 As String = Regex.Match(s, "<YR>(.*)</YR>").Groups.Item(1).Value
                                            Dim sTI2 As String = Regex.Match(s, "<TI>(.*)</TI>").Groups.Item(1).Value

                                            ' VB evaluates And before Or. A piece therefore
                                            ' matches when year, first-author surname and title
                                            ' all equal the dropped record's values, or all equal
                                            ' the kept record's original values.
                                            If sYR2 = sYR1 And sAU12 = sAU11 And sTI2 = sTI1 Or sYR2 = sYR And sAU12 = sAU1 And sTI2 = sTI Then

                                                ' A matching piece is replaced by the whole merged
                                                ' record, now at itemtoindex - i, without adding a
                                                ' prefix. A non-matching piece gets back the
                                                ' "<MedCite" that the split removed.
                                                s = sDB.Item(itemtoindex - i)
                                                bNeedsUpdating2 = True
                                            Else
                                                s = "<MedCite" + s
                                            End If
                                            sCntrlFld += s
                                        End If
                                    Next
                                    sCntrlFld += "</FSCite>"
                                    If bNeedsUpdating2 Then wc.Code.Text = sCntrlFld
                                    End If
                                End If
                        End If
                    Next
                    ' The selection moves to the merged record at its shifted index.
                    clbDatabase.SelectedIndex = itemtoindex - i
                Catch ex As Exception
                    MyLog("Error...MergeReference_1")
                Finally
                    doc.TrackRevisions = _bTrackRev
                End Try
            End If

            frmMergeReference.Dispose()

        Catch ex As Exception
            MyLog("Error...MergeReference")
        End Try


    End Sub
#End Region

#Region " Heading drag/drop "

    ''' <summary>
    ''' Moves a dragged record within clbDatabase, using the class-level itemFromIndex and
    ''' itemToIndex. It first sets the record's &lt;Head&gt; from the heading above the drop point
    ''' and pushes that change into the document through UpdateReferenceInDocumentAUTIYR.
    ''' </summary>
    Private Sub clbDatabase_DragDrop( _
    ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles clbDatabase.DragDrop
        Try
            Dim sHead As String = ""

            Dim i As Integer = itemToIndex - 1
            ' This walks up from the row above the drop position, where the record will stand, to
            ' the nearest non-selectable row, which is a heading, and that row's text becomes the
            ' moved record's <Head>. If no heading lies above, the record's heading is left as it was.
            While i >= 0
                If clbDatabase.GetProperty(i, CustomCheckedListBox.DataIndex.HasCode) = 0 Then
                    sHead = clbDatabase.GetText(i)
                    sDB.Item(itemFromIndex) = Regex.Replace(sDB.Item(itemFromIndex), "<Head>.*</Head>", "<Head>" + sHead + "</Head>")
                    Dim sAU12 As String
                    Dim sTI2 As String
                    Dim sYR2 As String
                    sAU12 = Regex.Match(sDB.Item(itemFromIndex), "<AU1>(.*)</AU1>").Groups.Item(1).Value
                    sYR2 = Regex.Match(sDB.Item(itemFromIndex), "<YR>(.*)</YR>").Groups.Item(1).Value
                    sTI2 = Regex.Match(sDB.Item(itemFromIndex), "<TI>(.*)</TI>").Groups.Item(1).Value
                    ' The document is updated while itemFromIndex still addresses the record,
                    ' before the lists are rearranged.
                    UpdateReferenceInDocumentAUTIYR(sAU12, sYR2, sTI2, itemFromIndex, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                    Exit While
                End If
                i -= 1
            End While

            ' The inserted row text comes from the drag data. The record copied into sDB comes
            ' from sDB at itemFromIndex, already carrying the new heading.
            Dim s As String = e.Data.GetData(GetType(String)).ToString
            bInternalChange = False

            clbDatabase.Items.Insert(itemToIndex, s)
            sDB.Insert(itemToIndex, sDB.Item(itemFromIndex))
            clbDatabase.SelectedIndex = itemToIndex

            ' Inserting at or before the source pushes the source down one row. From 2 to 5:
            ' insert at 5 and remove row 2, so the record ends at 4. From 5 to 2: insert at 2, the
            ' source moves to 6, and row 6 is removed.
            If itemToIndex > itemFromIndex Then
                clbDatabase.Items.RemoveAt(itemFromIndex)
                sDB.RemoveAt(itemFromIndex)
            Else
                clbDatabase.Items.RemoveAt(itemFromIndex + 1)
                sDB.RemoveAt(itemFromIndex + 1)
            End If

            bInternalChange = True

        Catch ex As Exception
            MyLog("Error...clbDatabase_DragDrop")
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' The selected heading row reads back with a "&lt;H&gt;" prefix. The label turns orange while
    ''' the edit box differs from that heading, marking a rename not yet applied, and light yellow
    ''' when they match.
    ''' </summary>
    Private Sub tbEditHeading_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbEditHeading.TextChanged
        Try
            If clbDatabase.GetText(clbDatabase.SelectedIndex) = "<H>" + tbEditHeading.Text Then
                lblHeadingUpdate.BackColor = System.Drawing.Color.LightYellow
            Else
                lblHeadingUpdate.BackColor = System.Drawing.Color.Orange

            End If
        Catch ex As Exception
            MyLog("Error...tbEditHeading_TextChanged")
        End Try
    End Sub


    ''' <summary>
    ''' Renames the selected heading. The new &lt;Head&gt; value is written to the sDB records under
    ''' the heading, the row text is replaced, and every field code in the document has the old
    ''' heading swapped for the new one.
    ''' </summary>
    Private Sub lblHeadingUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHeadingUpdate.Click

        Dim app As Word.Application = Globals.ThisAddIn.Application
        Dim doc As Word.Document = app.ActiveDocument
        Dim _bTrackRev As Boolean = False
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try
            Dim i As Integer = clbDatabase.SelectedIndex
            Dim sCurrentHeading As String = clbDatabase.GetText(clbDatabase.SelectedIndex)
            If IsNothing(sCurrentHeading) Then sCurrentHeading = ""
            ' An empty new name stops the rename, and the Finally block still restores revision
            ' tracking.
            If tbEditHeading.Text = "" Then Exit Sub
            i += 1
            While i <= clbDatabase.Items.Count - 1
                ' A row whose HasCode property is 0 is the next heading, which ends the group
                ' being renamed. Otherwise the group runs to the end of the list.
                If clbDatabase.GetProperty(i, CustomCheckedListBox.DataIndex.HasCode) = 0 Then Exit While
                sDB.Item(i) = Regex.Replace(sDB.Item(i), "<Head>.*</Head>", "<Head>" + tbEditHeading.Text + "</Head>")
                i += 1
            End While

            'There is a funny glitch in the Checklist - adding text to the box also inserts a '/r/n'

            Dim sText As String = tbEditHeading.Text
            clbDatabase.SetText(clbDatabase.SelectedIndex, sText)
            tbEditHeading.Text = sText

            If Not doc.Fields.Count = 0 Then

                Dim wc As Word.Field
                For Each wc In doc.Fields
                    If Not IsNothing(wc.Code.Text) Then
                        ' Regex.Escape makes the old heading match literally, so names containing
                        ' characters such as "(" or "." are found as written.
                        wc.Code.Text = Regex.Replace(wc.Code.Text, "<Head>" + Regex.Escape(sCurrentHeading) + "</Head>", "<Head>" + tbEditHeading.Text + "</Head>")
                        ' Citations with an empty <Head> are treated as belonging to "Unclassified" and
                        ' are renamed along with it.
                        If sCurrentHeading = "Unclassified" Then wc.Code.Text = Regex.Replace(wc.Code.Text, "<Head></Head>", "<Head>" + tbEditHeading.Text + "</Head>")
                    End If
                Next
            End If

            lblHeadingUpdate.BackColor = System.Drawing.Color.LightYellow

        Catch ex As Exception
            MyLog("Error...lblHeadingUpdate_Click")
        Finally
            doc.TrackRevisions = _bTrackRev
        End Try
    End Sub

    ''' <summary>
    ''' Works on a selection such as "Heart rate (HR)", where iLeft 12 and iRight 15 give the
    ''' abbreviation "HR" and the term "Heart rate". The term followed by the bracketed
    ''' abbreviation, and then the bare term, become "HR" throughout. Finally, the first "HR" in the
    ''' document is expanded back to "Heart rate (HR)", leaving one definition at the first use.
    ''' </summary>
    Private Sub btnFixOneAbbrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFixOneAbbrev.Click
        Try
            Dim app As Word.Application = Globals.ThisAddIn.Application
            Dim doc As Word.Document = app.ActiveDocument

            If IsNothing(doc) Then Exit Sub

            Dim sText As String = app.Selection.Text
            Dim iLeft, iRight As Integer
            iLeft = InStr(sText, "(")
            iRight = InStr(sText, ")")
            ' InStr is 1-based and returns 0 when the character is absent, so this rejects a
            ' selection missing either bracket.
            If iLeft < 1 Or iRight < 1 Then
                MsgBox("Selection should have 'Text (Abbr)' format")
                Return
            End If
            Dim sAbbv As String = Mid(sText, iLeft + 1, iRight - iLeft - 1)
            Dim sFind As String = Mid(sText, 1, iLeft - 1)
            sFind = LTrim(RTrim(sFind))
            Dim sReplaceS As String
            ' Spacing of zero to three blanks between term and bracket is covered. nTimes 2
            ' replaces every occurrence, so "Heart rate(HR)" and "Heart rate   (HR)" both become
            ' "HR".
            For i = 0 To 3 Step 1
                sReplaceS = sFind + Space(i) + "(" + sAbbv + ")"
                Replace(sReplaceS, sAbbv, 2, app)
            Next
            ' This step must follow the loop: running it first would leave "HR (HR)" behind.
            Replace(sFind, sAbbv, 2, app)
            sReplaceS = sFind + Space(1) + "(" + sAbbv + ")"
            ' nTimes 1 replaces a single match. Because Replace starts at the top of the document,
            ' this is the earliest "HR", and matching case leaves text such as "hr" untouched.
            Replace(sAbbv, sReplaceS, 1, app, True)
        Catch ex As Exception
            MyLog("Error...btnFixOneAbbrev_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Moves the selection to the start of the document (HomeKey unit 6 is the whole story) and
    ''' runs Word's Find with the given options. nTimes is passed as the replace mode: 1 replaces
    ''' the next match and 2 replaces all. With wrap set to continue, the search covers the whole
    ''' document.
    ''' </summary>
    Public Sub Replace(ByVal sFind As String, ByVal sReplace As String, ByVal nTimes As Integer, ByRef app As Word.Application, Optional ByVal bCase As Boolean = False, Optional ByVal bWholeWord As Boolean = False)
        Try
            ' Select the target text string
            app.Selection.HomeKey(Unit:=6)
            app.Selection.Find.ClearFormatting()
            With app.Selection.Find
                .Text = sFind
                .Replacement.Text = sReplace
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindContinue
                .Format = False
                .MatchCase = bCase
                .MatchWholeWord = bWholeWord
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
            End With
            app.Selection.Find.Execute(Replace:=Int(nTimes))
        Catch ex As Exception
            MyLog("Error...Replace")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles clrHighlight between yellow and bright green, and the caption names the new colour.
    ''' Any current value other than yellow switches to yellow.
    ''' </summary>
    Private Sub tglColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tglColor.Click
        Try
            If clrHighlight = Word.WdColorIndex.wdYellow Then
                clrHighlight = Word.WdColorIndex.wdBrightGreen
                tglColor.Text = "Green"
            Else
                clrHighlight = Word.WdColorIndex.wdYellow
                tglColor.Text = "Yellow"
            End If
        Catch ex As Exception
            MyLog("Error...tglColor_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Applies each find:replace line of the file named in My.Settings.FixesFile to the document as
    ''' a case-sensitive, whole-word replace-all. If the file is missing, Yes lets the user pick
    ''' one, which is saved to settings, and No exits.
    ''' </summary>
    Private Sub tsbFixJournaNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFixJournaNames.Click
        Try
            Dim app As Word.Application = Globals.ThisAddIn.Application
            Dim doc As Word.Document = app.ActiveDocument

            If IsNothing(doc) Then Exit Sub

            Dim sPathFile As String = My.Settings.FixesFile
            Dim i As Integer

            If Not System.IO.File.Exists(sPathFile) Then
                Dim sResult As String = MsgBox("No Fixes File Linked." + vbCrLf + "Click 'Yes' to identify one or" + vbCrLf + "'No' to create one ('List Fixes' button)", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "???")
                If sResult = vbNo Then Exit Sub

                Dim ofdAbbrev As New OpenFileDialog()
                ofdAbbrev.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                ofdAbbrev.InitialDirectory = "c:\"

                If ofdAbbrev.ShowDialog() = DialogResult.OK Then
                    My.Settings.FixesFile = ofdAbbrev.FileName
                    My.Settings.Save()
                    sPathFile = ofdAbbrev.FileName
                Else
                    Exit Sub
                End If

            End If

            Dim sFile As New StreamReader(sPathFile)
            Dim s = sFile.ReadLine()
            Dim sFind As String
            While Not IsNothing(s)
                ' The line is split at its first colon. For example, "Abc J:Abc. J." finds "Abc J"
                ' and replaces it with "Abc. J.". Later colons stay in the replacement, and lines
                ' without a colon are skipped. Lines run in file order, so a later line can alter
                ' the output of an earlier one.
                i = InStr(s, ":")
                If i > 0 Then
                    sFind = Mid(s, 1, i - 1)
                    Dim sReplaceS = Mid(s, i + 1, Len(s))
                    Replace(sFind, sReplaceS, 2, app, True, True)
                End If
                s = sFile.ReadLine()
            End While
            sFile.Close()

        Catch ex As Exception
            MyLog("Error...tsbFixJournaNames_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Opens the fixes file in Notepad for editing. When no file exists, a Save dialog chooses the
    ''' path, which is stored in settings. Shell with Wait False returns immediately, without
    ''' waiting for Notepad to close.
    ''' </summary>
    Private Sub tsbListJournalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbListJournalNames.Click
        Try
            Dim app As Word.Application = Globals.ThisAddIn.Application
            Dim doc As Word.Document = app.ActiveDocument

            If IsNothing(doc) Then Exit Sub

            Dim sPathFile As String = My.Settings.FixesFile()

            If Not System.IO.File.Exists(sPathFile) Then

                Dim ofdAbbrev As New SaveFileDialog()
                ofdAbbrev.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                ofdAbbrev.InitialDirectory = "c:\"

                If ofdAbbrev.ShowDialog() = DialogResult.OK Then
                    My.Settings.FixesFile = ofdAbbrev.FileName
                    My.Settings.Save()
                    sPathFile = ofdAbbrev.FileName
                Else
                    Exit Sub
                End If

            End If

            Shell("notepad.exe """ + sPathFile + """", AppWinStyle.MinimizedFocus, False)

        Catch ex As Exception
            MyLog("Error...tsbListJournalNames_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Copies the path of the selected tree node as built by GetTreeItemPath.
    ''' </summary>
    Private Sub lblCopyPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCopyPath.Click
        Try
            Clipboard.SetText(GetTreeItemPath())
        Catch ex As Exception
            MyLog("Error...lblCopyPath_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Starts from the selected node's own text and lets AddParent prepend its ancestors. If no
    ''' node is selected, reading its text fails, the error is logged and "" is returned.
    ''' </summary>
    Public Function GetTreeItemPath() As String
        Try
            Dim oNode As TreeNode = TreeView1.SelectedNode
            Dim sFile As String = oNode.Text
            AddParent(oNode, sFile)
            Return sFile
        Catch ex As Exception
            MyLog("Error...GetTreeItemPath")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Recursion climbs one level per call, prepending the parent text and a backslash; sFileName
    ''' is ByRef so each prefix accumulates. At level 0, a leading bracketed group is removed from
    ''' the start of the string, which is the root's text. For example, root "(x)Docs", child "Sub"
    ''' and selected "a.txt" give "Sub\a.txt", then "(x)Docs\Sub\a.txt", then "Docs\Sub\a.txt".
    ''' </summary>
    Public Sub AddParent(ByVal oNode As TreeNode, ByRef sFileName As String)
        Try
            If oNode.Level = 0 Then
                sFileName = Regex.Replace(sFileName, "^\(.*?\)", "")
            Else
                oNode = oNode.Parent
                sFileName = oNode.Text + "\" + sFileName
                AddParent(oNode, sFileName)
            End If
        Catch ex As Exception
            MyLog("Error...AddParent")
        End Try

    End Sub

#End Region

End Class
