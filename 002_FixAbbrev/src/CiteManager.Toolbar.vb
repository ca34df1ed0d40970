' Handles the toolbar, menu, label and timer events of the citation list control. It imports
' references through a dialog run from a worker thread, edits citation formats, and cleans MedCite
' field codes in the active Word document. It also filters, highlights and moves list rows, and
' paces PubMed calls. Rows in clbDatabase and the records in sDB are read and changed by the same
' index, so inserts and removals are made on both together. Each edit to document fields turns
' revision tracking off and restores it in a Finally block, so the edits are not recorded as
' tracked changes.
Imports System.Threading
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    'Function: This user control manages the citation database.
    'Update functions may be moved here from stand-alone forms MedCiteImport, 
    'this allows the citation database to be updated at the same time as filtering the text.
    Public Delegate Sub CheckFiles(ByVal nIndex As Integer)
    Public Delegate Sub oCLBDatabaseSetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal nVal As Integer, ByRef CLB As CustomCheckedListBox)
    Public Delegate Sub oCLBSetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal bVal As Byte)
    Public Delegate Sub oCompleteCheckingFreePDF()
    Public Delegate Sub oCompleteCheckingUpdate()
    ''' <summary>
    ''' Matches ImportListThreadEnd, so the worker thread can pass each chosen reference to the
    ''' control's thread through Invoke.
    ''' </summary>
    Public Delegate Sub oImportListThreadEnd(ByRef sRef As String, ByRef sRefText As String)
    ''' <summary>
    ''' Matches MyLog, so the worker can log through Invoke instead of calling it directly from its
    ''' own thread.
    ''' </summary>
    Public Delegate Sub oMyLog(ByRef sRef As String)

    Private Sub ImportListbetaToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ImportListbetaToolStripMenuItem.Click
        Try
            ' Marks the selected row with the highlight value before the import starts.
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, pHighlight, cHighlight)
            ' The first click finds no thread, so it builds one.
            If IsNothing(tImportForm) Then
                tImportForm = New Thread(AddressOf ImportListThread)
                tImportForm.Start()
                Msg.Text = "Import Form Initiated.."
            ElseIf Not tImportForm.IsAlive Then 'if still checking, restart thread
                Try
                    ' A thread that has already run cannot be started again, so this throws and
                    ' the catch builds a fresh thread instead.
                    tImportForm.Start()
                Catch ex As Exception
                    Try
                        tImportForm.Abort()
                        tImportForm = New Thread(AddressOf ImportListThread)
                        tImportForm.Start()
                        Msg.Text = "Import Form Initiated.."
                    Catch ex2 As Exception
                        Msg.Text = "some error.. retry"
                    End Try
                End Try
            Else 'don't run twice!
                Msg.Text = "Already checking"
            End If
        Catch ex As Exception
            MyLog("Error...ImportListbetaToolStripMenuItem_Click")
        End Try
    End Sub
    
    Public Sub ImportListThread()
        Try
            ' This worker waits for the dialog, which is made and shown on the control's own thread
            ' (Mono's forms run on one thread); list and log updates go there through Invoke too.
            ooImportListThreadEnd = New oImportListThreadEnd(AddressOf ImportListThreadEnd)
            ooMyLog = New oMyLog(AddressOf MyLog)

            Dim f As ImportReferenceList = Nothing
            Dim nCount As Integer
            Dim dr As DialogResult
            Invoke(Sub()
                       f = New ImportReferenceList
                       dr = f.ShowDialog
                   End Sub)
            If dr = DialogResult.OK Then
                For Each nodedb As TreeNode In f.tvRefs.Nodes
                    If nodedb.Checked = True Then
                        For Each noderef As TreeNode In nodedb.Nodes
                            If noderef.Checked = True Then
                                ' The reference number is the digits in brackets at the very end
                                ' of the node text, e.g. "Title (3)" gives 3, which indexes
                                ' f.sRefs and f.sRefsText. With no match, Val of the empty group
                                ' gives 0.
                                nCount = Val(System.Text.RegularExpressions.Regex.Match(noderef.Text, "\((\d+)\)\z").Groups(1).Value)
                                ' Runs ImportListThreadEnd on the control's thread once for each
                                ' checked reference under a checked database node.
                                Invoke(ooImportListThreadEnd, f.sRefs(nCount), f.sRefsText(nCount))
                            End If
                        Next
                    End If
                Next
            End If
            ' The dialog was made on the control's thread, so it is disposed there too.
            Invoke(New MethodInvoker(AddressOf f.Dispose))
        Catch ex As Exception
            Invoke(ooMyLog, "Error...ImportListThread")
        End Try
    End Sub

    Public Sub ImportListThreadEnd(ByRef sRef As String, ByRef sRefText As String)
        ' The value 2 is passed as stands, with the reference text, to AddRef2DBList.
        AddRef2DBList(sRef, 2, sRefText)
        ' Clicking refresh re-sorts the list and reapplies headings and icons after each added
        ' reference.
        tsbRefresh.PerformClick()
    End Sub

    Private Sub lblDesignCitationFormat_Click(sender As System.Object, e As System.EventArgs) Handles lblDesignCitationFormat.Click
        Try
            Dim f As New DesignCitationFormat
            If clbDatabase.SelectedIndex > -1 Then
                ' The selected record is the sample the format designer works on. With no
                ' selection, the fixed sample record below is used.
                f.sRef = sDB(clbDatabase.SelectedIndex)
            Else
                f.sRef = "<MedCite><AU1>Doe</AU1><YR>2009</YR><AUS><AU>Firstname, L. N.</AU></AUS><TI>Title testing.</TI><JN>Journal Name</JN><PG>123-4</PG><PMID>12345667</PMID><VO>22</VO><Notes></Notes><Head>Other</Head></MedCite>"
            End If
            f.cmbCitationFormat.Items.Clear()
            ' The dialog gets a copy of this control's format list and current choice.
            For Each item In cmbCitationFormat.Items
                f.cmbCitationFormat.Items.Add(item)
            Next
            f.cmbCitationFormat.SelectedIndex = cmbCitationFormat.SelectedIndex
            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Only on OK does the dialog's list replace this control's list and selection.
                ' Cancel leaves both unchanged.
                cmbCitationFormat.Items.Clear()
                For Each item In f.cmbCitationFormat.Items
                    cmbCitationFormat.Items.Add(item)
                Next
                cmbCitationFormat.SelectedIndex = f.cmbCitationFormat.SelectedIndex
            End If
            f.Dispose()
        Catch ex As Exception
            MyLog("Error...lblDesignCitationFormat_Click")
        End Try
    End Sub

    Private Sub tsbErrorLog_Click(sender As System.Object, e As System.EventArgs) Handles tsbErrorLog.Click
        Try
            Globals.ThisAddIn.formActivityLog.Show()
        Catch ex As Exception
            MyLog("Error...tsbErrorLog_Click")
        End Try
    End Sub

    Public Sub MyLog(ByRef sLog As String)
        ' Logging is an assignment to the add-in's MyLog property, so every handler's error
        ' message goes to the same place.
        Globals.ThisAddIn.MyLog = sLog
    End Sub

    Private Sub tsbFixes_Click(sender As System.Object, e As System.EventArgs) Handles tsbFixes.Click
        ' Field fixes run first, then duplicate references are removed.
        RunAllFixes(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        RemoveDuplicateReferences2()
    End Sub

    Public Sub RunAllFixes(ByVal _bTrackRev As Boolean)
        'fixes that work on doc fields
        Dim oDoc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        ' The incoming value is replaced by the document's current tracking state, which the
        ' Finally block restores.
        _bTrackRev = oDoc.TrackRevisions
        oDoc.TrackRevisions = False
        Try
            For Each oField As Word.Field In oDoc.Fields
                If Not IsNothing(oField.Code.Text) Then
                    'RemoveDuplicateRefsInFields...not elegant but works!
                    Dim bFound As Boolean = False
                    Dim sFixedDoc As String = ""
                    If Not IsNothing(oField.Code.Text) Then
                        ' Splitting on "<MedCite>" gives the text before the first citation, then
                        ' one segment per citation.
                        Dim sCit() As String = Regex.Split(oField.Code.Text, "<MedCite>")
                        ' Each later segment i blanks any earlier, non-empty segment m that it
                        ' contains, so for copies of a citation only the last one is kept.
                        ' Example: "X<MedCite>a<MedCite>a" splits to X, a, a. When i is 2, segment
                        ' 1 ("a") is found in it and blanked.
                        For i As Integer = sCit.Count - 1 To 0 Step -1
                            For m As Integer = 0 To i - 1
                                If sCit(m) <> "" Then
                                    If InStr(sCit(i), sCit(m)) <> 0 Then
                                        sCit(m) = ""
                                        bFound = True
                                    End If
                                End If
                            Next m
                        Next i
                        If bFound Then
                            ' Every kept segment except the last gets its "<MedCite>" separator
                            ' back. The last is appended bare, so the example rebuilds to
                            ' "X<MedCite>a".
                            For i As Integer = 0 To sCit.Count - 2 'note -2
                                If sCit(i) <> "" Then sFixedDoc &= sCit(i) & "<MedCite>"
                            Next i
                            sFixedDoc &= sCit(sCit.Count - 1)
                            ' The field code is only rewritten when a duplicate was found.
                            oField.Code.Text = sFixedDoc
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MyLog("Error...RunAllFixes_1")
        Finally
            oDoc.TrackRevisions = _bTrackRev
        End Try
        ' Runs after tracking has been restored, and reads the tracking state again.
        FixCommentsInTitle(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub

    Public Sub FixCommentsInTitle(ByVal _bTrackRev As Boolean)
        Dim oDoc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        _bTrackRev = oDoc.TrackRevisions
        oDoc.TrackRevisions = False
        Try
            '*** Fix '[Comment]'
            '- probably only done once for clbDatabase
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                ' The loose test accepts any text around "comment" inside brackets. The replace
                ' below removes only brackets with at most six characters on each side of it, e.g.
                ' "[my comment]".
                If Regex.IsMatch(clbDatabase.Items(i), "\[.*comment.*\]", RegexOptions.IgnoreCase) Then
                    clbDatabase.Items(i) = Regex.Replace(clbDatabase.Items(i), "\[.{0,6}comment.{0,6}\]", "", RegexOptions.IgnoreCase)
                    ' The record in sDB is changed with the same pattern, so the row and its
                    ' record stay in step.
                    sDB(i) = Regex.Replace(sDB(i), "\[.{0,6}comment.{0,6}\]", "", RegexOptions.IgnoreCase)
                End If
            Next i
            For Each oField As Word.Field In oDoc.Fields
                If Not IsNothing(oField.Code.Text) Then
                    Dim temp As String = oField.Code.Text
                    ' In document fields, only the exact bracketed word "[comment]" is removed, in
                    ' any letter case.
                    If Regex.IsMatch(temp, "\[comment\]", RegexOptions.IgnoreCase) Then
                        oField.Code.Text = Regex.Replace(temp, "\[comment\]", "", RegexOptions.IgnoreCase)
                    End If
                End If
            Next
        Catch ex As Exception
            MyLog("Error...FixCommentsInTitle")
        Finally
            oDoc.TrackRevisions = _bTrackRev
        End Try
    End Sub

    Private Sub clbDatabase_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Private Sub AllToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AllToolStripMenuItem.Click
        Try
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                clbDatabase.SetProperty(i, pHighlight, cHighlight)
            Next
        Catch ex As Exception
            MyLog("Error...CheckMarksToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub NoneToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NoneToolStripMenuItem.Click
        Try
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                ' Only rows holding exactly cHighlight are cleared. Rows with any other value of
                ' the property are left as they are.
                If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then clbDatabase.SetProperty(i, pHighlight, 0)
            Next
        Catch ex As Exception
            MyLog("Error...CheckMarksToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub lblSavePubmedString_Click(sender As System.Object, e As System.EventArgs) Handles lblSavePubmedString.Click
        My.Settings.PubmedWebString = tbPubmedWebString.Text
    End Sub

    Private Sub lblDefaultPubmedString_Click(sender As System.Object, e As System.EventArgs) Handles lblDefaultPubmedString.Click
        tbPubmedWebString.Text = "http://www.ncbi.nlm.nih.gov/pubmed/"
    End Sub

    Private Sub lblLoadPubmedWebString_Click(sender As System.Object, e As System.EventArgs) Handles lblLoadPubmedWebString.Click
        tbPubmedWebString.Text = My.Settings.PubmedWebString
    End Sub
    Public Sub tbCLBSearch_TextChanged()
        clbDatabase.bHoldRefresh = True
        Dim nSelectedIndex As Integer = clbDatabase.SelectedIndex
        ' The selection is cleared while rows change, then set back to the same index afterwards.
        clbDatabase.SelectedIndex = -1
        ' Words split on spaces are each used as a regex pattern, and a row passes only if its sDB
        ' record matches every word. Example: "heart 2009" needs both words. An empty box gives
        ' one empty pattern, which matches every row.
        Dim sTextInTb() As String = Regex.Split(tbCLBSearch.Text, " +")
        Dim bFound As Boolean
        Try
            For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
                bFound = True
                For Each sTb As String In sTextInTb
                    bFound = Regex.IsMatch(sDB(i), sTb, RegexOptions.IgnoreCase)
                    If bFound = False Then Exit For
                Next
                If bFound Then
                    clbDatabase.SetProperty(i, pHeadingCollapse, 0)
                Else
                    ' Rows that fail any word get heading-collapse 1, and rows that pass get 0.
                    clbDatabase.SetProperty(i, pHeadingCollapse, 1)
                End If
            Next i
        Catch ex As Exception
            MyLog("Error...tbCLBSearch_TextChanged")
        End Try
        clbDatabase.SelectedIndex = nSelectedIndex
        ' bHoldRefresh batches the property changes, so the list is repainted once at the end.
        clbDatabase.bHoldRefresh = False
        clbDatabase.Repaint()
    End Sub

    Private Sub lblRemoveSearch_Click(sender As System.Object, e As System.EventArgs) Handles lblRemoveSearch.Click
        clbDatabase.bHoldRefresh = True
        For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
            ' Every row's collapse flag is reset to 0 and the search box is emptied, undoing the
            ' filter.
            clbDatabase.SetProperty(i, pHeadingCollapse, 0)
            tbCLBSearch.Text = ""
        Next i
        clbDatabase.bHoldRefresh = False
        clbDatabase.Repaint()
    End Sub

    Private Sub tbCLBSearch_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles tbCLBSearch.KeyPress
        ' Typing only starts the timer, so the filter runs on the timer's next tick rather than on
        ' each key press.
        TimerFilterCLB.Enabled = True
    End Sub

    Private Sub tbCLBSearch_Leave(sender As System.Object, e As System.EventArgs) Handles tbCLBSearch.Leave
        ' Leaving the box drops any pending filter run.
        TimerFilterCLB.Enabled = False
    End Sub

    Private Sub TimerFilterCLB_Tick(sender As System.Object, e As System.EventArgs) Handles TimerFilterCLB.Tick
        tbCLBSearch_TextChanged()
        ' The timer is switched off after one run, and the next key press starts it again.
        TimerFilterCLB.Enabled = False
    End Sub

    Private Sub SingleToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SingleToolStripMenuItem.Click
        clbDatabase.Lines = 1
        clbDatabase.Repaint()
    End Sub

    Private Sub DoubleToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DoubleToolStripMenuItem.Click
        clbDatabase.Lines = 2
        clbDatabase.Repaint()
    End Sub

    Private Sub VariableToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles VariableToolStripMenuItem.Click
        ' Variable height is stored as line count 3.
        clbDatabase.Lines = 3
        clbDatabase.Repaint()
    End Sub

    Private Sub MoveSelectedHereToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MoveSelectedHereToolStripMenuItem.Click
        Try
            Dim sHead As String = ""
            ' Walks up from the right-clicked row to the nearest row whose pNotHeading is 0. That
            ' row's text is the heading the moved rows get. If none is found, the heading is left
            ' empty.
            For i As Integer = nItemRightClick To 0 Step -1
                If clbDatabase.GetProperty(i, pNotHeading) = 0 Then
                    sHead = clbDatabase.GetText(i)
                    Exit For
                End If
            Next
            clbDatabase.bHoldRefresh = True
            Dim nMoved As Integer = 0
            ' Highlighted rows are visited from the bottom up. Each one is moved to the
            ' right-clicked position.
            For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
                If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then
                    ' Rows already moved sit in a block starting at nItemRightClick, and nMoved
                    ' widens the skipped range so that none of them is moved twice.
                    If (i < nItemRightClick - 1 Or i > nItemRightClick + nMoved) Then
                        '1. move in clbAll
                        sDB(i) = Regex.Replace(sDB(i), "<Head>.*</Head>", "<Head>" & sHead & "</Head>")
                        Dim sAU1 As String = Regex.Match(sDB(i), "<AU1>(.*)</AU1>").Groups(1).Value
                        Dim sYR As String = Regex.Match(sDB(i), "<YR>(.*)</YR>").Groups(1).Value
                        Dim sTI As String = Regex.Match(sDB(i), "<TI>(.*)</TI>").Groups(1).Value
                        UpdateReferenceInDocumentAUTIYR(sAU1, sYR, sTI, i, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                        clbDatabase.Items.Insert(nItemRightClick, clbDatabase.Items(i))
                        sDB.Insert(nItemRightClick, sDB(i))
                        ' Inserting above row i pushes the original down to i + 1, which is where
                        ' it is removed. Then i is raised by one so that, after Next steps down,
                        ' the row that moved into i is checked. Example: target 2 and row 5. The
                        ' original is removed at 6, row 4 now sits at 5, and 5 is visited next.
                        If i > nItemRightClick Then
                            clbDatabase.Items.RemoveAt(i + 1)
                            sDB.RemoveAt(i + 1)
                            nMoved += 1
                            i += 1
                        Else
                            ' A row above the target is not shifted by the insert, so it is
                            ' removed at i.
                            clbDatabase.Items.RemoveAt(i)
                            sDB.RemoveAt(i)
                        End If
                    End If
                End If
            Next i
        Catch ex As Exception
            MyLog("Error...MoveSelectedHereToolStripMenuItem_Click")
        Finally
            clbDatabase.bHoldRefresh = False
        End Try
    End Sub

    Private Sub tsbRefresh_Click(sender As System.Object, e As System.EventArgs) Handles tsbRefresh.Click
        '- fix: key point is RemoveAllDBListEntries should not (maybe) reorder referernces from document, so instead of calling RemoveAllDBListEntries() just use list.clear
        'ie, just do SortMethod as below
        Select Case clbDatabase.SortMethod
            Case 1
                Sort1Index()
            Case 2
                Sort2Author()
            Case 3
                Sort3YearDown()
            Case 4
                Sort4YearUp()
            Case Else
        End Select
        ' Headings and icons are reapplied after sorting, when they are turned on.
        If clbDatabase.HeadingsOn Then HeadingsOn()
        If clbDatabase.IconsOn Then IconsOn(1)
    End Sub

    Private Sub TimerPubmed3perS_Tick(sender As System.Object, e As System.EventArgs) Handles TimerPubmed3perS.Tick
        'available every 1/3 of second
        bPubmedGreen = True
    End Sub

    ''' <summary>
    ''' Blocks the calling thread only while the PubMed timer runs. It does not update
    ''' timeLastPubmedCall itself.
    ''' </summary>
    Public Sub LoopTillPubmedGreen()
        If TimerPubmed3perS.Enabled Then
            'check if passed 340ms since last call
            Do While Now.Subtract(timeLastPubmedCall).TotalMilliseconds < 340
                Thread.Sleep(100)
            Loop
            'call pubmed!
        End If
    End Sub
End Class
