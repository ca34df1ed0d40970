' Keeps the reference pane's row flags, heading groups, keyboard shortcuts and background
' free-full-text check in step with the active Word document. The pane holds two lists,
' clbDatabase (displayed rows) and sDB (each row's reference markup), which must stay
' index-aligned. IconsOn finds files through findPDF and reads PMIDs from sDB to set each row's
' flags, and CheckPDFFiles toggles those flags on and off. HeadingsOn regroups both lists under
' heading rows, and tsbHeadings_Click removes the headings and re-sorts. StartCheckingPDF runs
' CheckFreeFullText on thread t, which works on snapshots and passes list changes back through
' Invoke.
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Net.WebClient
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core.MsoButtonSetup
Imports System.IO
Imports System.Net.Mail


Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    Private Sub tsbFindAbstractTaskpane_Click(sender As System.Object, e As System.EventArgs)
        Try
            Dim nIndex As Integer = clbDatabase.SelectedIndex
            ' The PMID comes from the sDB entry at the selected row. With no selection the index
            ' is -1, the lookup throws, and the catch only logs.
            Dim sPMID As String = Regex.Match(sDB(nIndex), "<PMID>(.*?)</PMID>").Groups(1).Value
            ' The pattern is anchored only at the start, so any value beginning with 5 to 11
            ' digits passes, and an empty match leaves SearchPubmed unchanged.
            If Regex.IsMatch(sPMID, "^(\d{5,11})") Then
                Globals.ThisAddIn.SearchPubmed = sPMID
            End If
        Catch ex As Exception
            MyLog("Error...tsbFindAbstractTaskpane_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True for the first file named sFileName with any extension whose full path contains
    ''' ".pdf" or ".htm" (case-sensitive, unanchored), looking in sPath and then in its direct
    ''' subfolders only. sFullPath receives the found file, or else the last scanned folder whose
    ''' name starts with "ref". A missing or unreadable folder is caught and returns False.
    ''' </summary>
    Public Function findPDF(ByRef sFileName As String, ByRef sPath As String, ByVal bOpen As Boolean, Optional ByRef sFullPath As String = "", Optional ByVal bInside As Boolean = False) As Boolean
        Dim sFullPathFile As IO.FileInfo
        Dim oPathInfo As IO.DirectoryInfo
        Dim arrFilesInFileInfo() As IO.FileInfo
        Dim arrFoldersInFileInfo() As IO.DirectoryInfo
        Dim i As Integer
        Try
            findPDF = False ' filePDF found
            oPathInfo = New IO.DirectoryInfo(sPath)
            arrFilesInFileInfo = oPathInfo.GetFiles(sFileName + ".*")
            ' This records a candidate folder for the caller even when no file is found, and a
            ' later match overwrites it.
            If Regex.IsMatch(oPathInfo.Name, "^ref", RegexOptions.IgnoreCase) Then sFullPath = oPathInfo.FullName
            For Each sFullPathFile In arrFilesInFileInfo
                ' Because the match is not anchored, "x.pdf.bak" or "x.html" also qualify.
                If Regex.IsMatch(sFullPathFile.FullName, "(\.pdf|\.htm)") Then
                    sFullPath = sFullPathFile.FullName
                    If bOpen Then
                        If bInside Then
                            ' bInside shows the file in the add-in's own viewer; otherwise
                            ' Process.Start opens it with the system's default handler.
                            Globals.ThisAddIn.ShowPDF(sFullPathFile.FullName, sFileName)
                        Else
                            Process.Start(sFullPathFile.FullName)
                        End If
                        findPDF = True
                        Exit Function
                    Else
                        findPDF = True
                        Exit Function
                    End If
                End If
            Next
            arrFoldersInFileInfo = oPathInfo.GetDirectories()
            For i = 0 To arrFoldersInFileInfo.Length - 1
                ' Subfolders are visited in the order GetDirectories returns them, so with several
                ' "ref" folders the last one wins as the fallback path.
                If Regex.IsMatch(arrFoldersInFileInfo(i).Name, "^ref", RegexOptions.IgnoreCase) Then sFullPath = arrFoldersInFileInfo(i).FullName
                arrFilesInFileInfo = arrFoldersInFileInfo(i).GetFiles(sFileName + ".*")
                For Each sFullPathFile In arrFilesInFileInfo
                    If Regex.IsMatch(sFullPathFile.FullName, "(\.pdf|\.htm)") Then
                        sFullPath = sFullPathFile.FullName
                        If bOpen Then
                            If bInside Then
                                Globals.ThisAddIn.ShowPDF(sFullPathFile.FullName, sFileName)
                            Else
                                Process.Start(sFullPathFile.FullName)
                            End If
                            findPDF = True
                            Exit Function
                        Else
                            findPDF = True
                            Exit Function
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            MyLog("Error...findPDF")
            findPDF = False
        End Try
    End Function
    Private Sub tsbCheckPdfFiles_Click(sender As System.Object, e As System.EventArgs) Handles tsbCheckPdfFiles.Click
        CheckPDFFiles()
    End Sub
    ''' <summary>
    ''' Sets the file and PMID flags on every non-heading row. bRemoveHighlight 1 also clears
    ''' highlights, and CheckFreeFullText passes 0 so that highlighted rows survive for its
    ''' selected-only mode. If the document has never been saved, its Path is empty, so the file
    ''' check is skipped but PMID flags are still set.
    ''' </summary>
    Public Sub IconsOn(Optional ByVal bRemoveHighlight As Byte = 1)
        Try
            Dim oDoc2DL As Word.Document
            oDoc2DL = Globals.ThisAddIn.Application.ActiveDocument
            Dim bContinueToEnable As Boolean = True
            Dim sPath As String = oDoc2DL.Path
            If sPath = "" Then
                Msg.Text = "Save file"
                bContinueToEnable = False
            End If
            Dim sSearch, nPreText, sDisplayString As String
            ' Both flags stay raised for the whole loop so that refreshes and selection handlers
            ' ignore these programmatic edits; Finally lowers them and repaints even after an
            ' error.
            clbDatabase.bHoldRefresh = True
            bInternalSelectionChange = True
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                sDisplayString = clbDatabase.GetText(i)
                ' The search key is the first bracketed text with its spaces removed. For example,
                ' "12-[Smith 2001] Title" gives "Smith2001", which findPDF looks up as
                ' "Smith2001.*".
                sSearch = Regex.Match(sDisplayString, "\[(.*?)\]").Groups(1).Value
                sSearch = Regex.Replace(sSearch, " *", "")
                If clbDatabase.GetProperty(i, pNotHeading) = 1 Then
                    If bRemoveHighlight = 1 Then clbDatabase.SetProperty(i, pHighlight, 0)
                    ' A leading number or <...> block before "-[" or "-<" is split off and then
                    ' put back. For "12-[Smith 2001] Title", nPreText is "12" and the row text is
                    ' rewritten unchanged.
                    nPreText = Regex.Match(sDisplayString, "(\d+|<.*>)-(<|\[)").Groups(1).Value
                    sDisplayString = Regex.Replace(sDisplayString, "(\d+|<.*>)-(<|\[)", "$2")
                    If bContinueToEnable Then
                        ' A VB Boolean True converts to -1, so multiplying by -1 stores 1 for
                        ' found and 0 for not found; the PMID flag below uses the same trick.
                        clbDatabase.SetProperty(i, pPDF, findPDF(sSearch, sPath, False) * -1)
                    End If
                    clbDatabase.SetProperty(i, pPMID, Regex.IsMatch(sDB(i), "<PMID>\d{4,9}</PMID>") * -1)
                    If nPreText <> "" Then
                        clbDatabase.SetText(i, nPreText & "-" & sDisplayString)
                    Else
                        clbDatabase.SetText(i, sDisplayString)
                    End If
                End If
            Next i
        Catch ex As Exception
            MyLog("Error...IconsOn")
        Finally
            bInternalSelectionChange = False
            clbDatabase.bHoldRefresh = False
            clbDatabase.Refresh()
        End Try
    End Sub
    ''' <summary>
    ''' Toggles row flags on or off. The clbDatabase.IconsOn flag records the state, and the button
    ''' image shows it as pressed or unpressed.
    ''' </summary>
    Public Sub CheckPDFFiles(Optional ByVal bRemoveHighlight As Byte = 1)
        Try
            If clbDatabase.IconsOn Then
                IconsOff()
                clbDatabase.IconsOn = False
                tsbCheckPdfFiles.Image = My.Resources.IconFileGlobe20x24
            Else
                IconsOn(bRemoveHighlight)
                clbDatabase.IconsOn = True
                tsbCheckPdfFiles.Image = My.Resources.IconFileGlobePressed20x242
            End If
        Catch ex As Exception
            MyLog("Error...CheckPDFFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Properties 2 and 3 are cleared on every row, heading rows included. This also runs directly
    ''' when tsbRemoveIcons is clicked, which leaves the IconsOn flag and button image unchanged.
    ''' </summary>
    Public Sub IconsOff() Handles tsbRemoveIcons.Click
        Try
            Dim i, j As Integer
            For i = 0 To clbDatabase.Items.Count - 1
                Try
                    bInternalSelectionChange = True
                    For j = 2 To 3
                        clbDatabase.SetProperty(i, j, False)
                    Next j
                Finally
                    bInternalSelectionChange = False
                End Try
            Next i
        Catch ex As Exception
            MyLog("Error...tsbRemoveIcons_Click")
        End Try
    End Sub

    Private Sub ebWebReqTimeOut_TextChanged(sender As System.Object, e As System.EventArgs) Handles ebWebReqTimeOut.TextChanged
        Try
            ' Saved on every keystroke; text that the setting's type cannot take throws and is
            ' only logged.
            My.Settings.WebTimeOut = ebWebReqTimeOut.Text
            My.Settings.Save()
        Catch ex As Exception
            MyLog("Error...ebWebReqTimeOut_TextChanged")
        End Try
    End Sub
 
    Private Sub tbPDFDLTimeOut_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbPDFDLTimeOut.TextChanged
        Try
            My.Settings.PDFDownloadTimeOut = tbPDFDLTimeOut.Text
            My.Settings.Save()
        Catch ex As Exception
            MyLog("Error...ebWebReqTimeOut_TextChanged")
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds both lists grouped by each reference's &lt;Head&gt; value, with "Unclassified" for
    ''' entries that have none. Each group is preceded by a heading row, and groups are ordered
    ''' alphabetically while rows inside a group keep their current order.
    ''' </summary>
    Public Sub HeadingsOn()
        Try
            ' Fixed sizes allow up to 1000 rows and 99 distinct headings; index 0 of sAllHeadings
            ' is never filled.
            Dim sCurHeadings(999) As String
            Dim sListHeadings(9) As String
            Dim sAllHeadings(99) As String

            ' Duplicates are removed before the per-row arrays are filled, so the row count used
            ' below is already final.
            RemoveDuplicateReferences()

            For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
                sCurHeadings(i) = Regex.Match(sDB(i), "<Head>(.*)</Head>").Groups(1).Value
                If sCurHeadings(i) = "" Then sCurHeadings(i) = "Unclassified"
            Next i
            Dim nCurHeadings As Integer
            For j As Integer = 0 To clbDatabase.Items.Count - 1
                Dim bFound As Boolean = False
                ' A linear search over the headings collected so far keeps the first-seen order
                ' until the sort. For example, rows headed A, B, A give nCurHeadings = 2.
                For k As Integer = 1 To nCurHeadings
                    If sCurHeadings(j) = sAllHeadings(k) Then
                        bFound = True
                        Exit For
                    End If
                Next k
                If bFound = False Then
                    nCurHeadings += 1
                    sAllHeadings(nCurHeadings) = sCurHeadings(j)
                End If
            Next j
            Dim tempSDB As New ArrayList
            Dim tempCLB As New CustomCheckedListBox
            ReDim Preserve sAllHeadings(nCurHeadings)
            ' The array is trimmed to nCurHeadings + 1 slots. Its unused slot 0 is Nothing, which
            ' sorts first, so the real headings stay at indices 1 to nCurHeadings in order.
            Array.Sort(sAllHeadings)
            Dim sHeading As String
            For k As Integer = 1 To nCurHeadings
                ' An empty sDB entry is paired with each heading row so that sDB indices keep
                ' matching list indices.
                tempSDB.Add("")
                sHeading = sAllHeadings(k)
                ' Heading rows are marked only by eight NUL characters before the heading name.
                tempCLB.Items.Add(ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & sHeading)
                For j As Integer = 0 To clbDatabase.Items.Count - 1
                    If sCurHeadings(j) = sHeading Then
                        tempSDB.Add(sDB(j))
                        tempCLB.Items.Add(clbDatabase.Items(j))
                    End If
                Next j
            Next k
            ' Items are copied back one by one into the existing control, so that control and its
            ' settings are kept; only sDB is swapped for the new list.
            clbDatabase.Items.Clear()
            For Each it As Object In tempCLB.Items
                clbDatabase.Items.Add(it)
            Next

            sDB = tempSDB
        Catch ex As Exception
            MyLog("Error...HeadingsOn")
        End Try
    End Sub


    Private Sub tsbHeadings_Click(sender As System.Object, e As System.EventArgs) Handles tsbHeadings.Click
        Try
            If clbDatabase.HeadingsOn Then
                clbDatabase.HeadingsOn = False
                tsbHeadings.Image = My.Resources.IconHeading22
                ' Rows whose pNotHeading property is 0 are heading rows. They are removed from
                ' both lists from the end backwards, so earlier indices stay valid while removing.
                For i As Integer = clbDatabase.Items.Count - 1 To 0 Step -1
                    If clbDatabase.GetProperty(i, pNotHeading) = 0 Then
                        clbDatabase.Items.RemoveAt(i)
                        sDB.RemoveAt(i)
                    End If
                Next i
                ' The routine matching the saved SortMethod restores the order; any other value
                ' leaves the grouped order with the headings removed.
                Select Case clbDatabase.SortMethod
                    Case 1
                        Sort1Index()
                    Case 2
                        Sort2Author()
                    Case 3
                        Sort3YearDown()
                    Case 4
                        Sort4YearUp()
                End Select
            Else
                clbDatabase.HeadingsOn = True
                tsbHeadings.Image = My.Resources.IconHeadingPressed22x22
                HeadingsOn()
            End If
        Catch ex As Exception
            MyLog("Error...tsbHeadings_Click")
        End Try
    End Sub
    Private Sub clbDatabase_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles clbDatabase.KeyDown
        Dim oDoc As Word.Document
        Try
            ' Control.ModifierKeys reads the live keyboard state rather than e.Modifiers. Each
            ' shortcut needs Ctrl, and Ctrl+Shift+Q stops the background check while Ctrl+Q starts
            ' it.
            If e.KeyCode = Keys.P AndAlso ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0) Then
                OpenPDF(False)
            ElseIf e.KeyCode = Keys.W AndAlso ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0) Then
                OpenWeb(True)
            ElseIf e.KeyCode = Keys.H AndAlso ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0) Then
                oDoc = Globals.ThisAddIn.Application.ActiveDocument()
                ' The document's current revision-tracking setting is passed through.
                HighlightInDoc(oDoc.TrackRevisions)
            ElseIf e.KeyCode = Keys.C AndAlso ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0) Then
                CopyPath()
            ElseIf e.KeyCode = Keys.I AndAlso ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0) Then
                InsertInDoc()
            ElseIf e.KeyCode = Keys.Q AndAlso ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0) Then
                If ((System.Windows.Forms.Control.ModifierKeys And Keys.Shift) <> 0) Then
                    StopCheckingPDF()
                Else
                    StartCheckingPDF()
                End If
            End If
        Catch ex As Exception
            MyLog("Error...clbDatabase_KeyDown")
        End Try
    End Sub
    ''' <summary>
    ''' Field t holds the single background check. A new thread starts only when none exists or the
    ''' previous one has finished, so two checks never run at once.
    ''' </summary>
    Public Sub StartCheckingPDF()
        Try
            If IsNothing(t) Then
                t = New System.Threading.Thread(AddressOf Me.CheckFreeFullText)
                t.Start()
                Msg.Text = "Checking Free PDF.."
            ElseIf t.IsAlive Then
                Msg.Text = "Already checking"
            Else
                ' This branch is reached only when t has finished; the old thread is dropped
                ' before a fresh one starts.
                Try
                    t.Abort()
                    t = Nothing

                    t = New System.Threading.Thread(AddressOf Me.CheckFreeFullText)
                    t.Start()

                Catch ex As Exception
                    MyLog("Error...StartCheckingPDF-ex2")
                End Try
            End If
        Catch ex As Exception
            MyLog("Error...StartCheckingPDF")
        End Try
    End Sub
    ''' <summary>
    ''' Aborting ends CheckFreeFullText wherever it is, and flags already set on rows stay set.
    ''' </summary>
    Public Sub StopCheckingPDF()
        Try
            If Not IsNothing(t) Then
                If t.IsAlive Then
                    t.Abort()
                    t = Nothing
                Else
                    t = Nothing
                End If
                Msg.Text = "Stopped checking free PDF"
            Else
                Msg.Text = "Already stopped"
            End If
        Catch ex As Exception
            MyLog("Error...StopCheckingPDF")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a row index from a snapshot list CLB back to clbDatabase by display text, because the
    ''' live list may have been re-sorted. If row 5 of the snapshot now sits at row 2, the text
    ''' search finds row 2. With duplicate texts the first match wins, and with no match nothing is
    ''' set.
    ''' </summary>
    Public Sub CLBDatabaseSetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal nVal As Integer, ByRef CLB As CustomCheckedListBox)
        Try
            If clbDatabase.GetText(nIndex) = CLB.GetText(nIndex) Then
                clbDatabase.SetProperty(nIndex, nProp, nVal)
            Else
                For i As Integer = 0 To clbDatabase.Items.Count - 1
                    If clbDatabase.GetText(i) = CLB.GetText(nIndex) Then
                        clbDatabase.SetProperty(i, nProp, nVal)
                        Exit For
                    End If
                Next i
            End If
        Catch ex As Exception
            MyLog("Error...CLBDatabaseSetProperty")
        End Try
    End Sub
    ''' <summary>
    ''' Passed to the worker as a delegate and run on the pane's thread. It rescans every row
    ''' because the worker could not map its results back; the default argument also clears
    ''' highlights.
    ''' </summary>
    Public Sub CompleteCheckingFreePDF()
        Try
            IconsOn()
            Msg.Text = "Completed Checking Free PDF"
        Catch ex As Exception
            MyLog("Error...CompleteCheckingFreePDF")
        End Try
    End Sub
    Public Sub UpdateReferenceInDocumentAUTIYR(ByVal sAU1 As String, ByVal sYR As String, ByVal sTI As String, ByVal nIndex As Integer, ByVal _bTrackRev As Boolean)
        ' Cut at its last comma, as each citation's first author is below.
        sAU1 = Regex.Replace(sAU1, "(.*),.*", "$1")
        Dim oWordDoc As Word.Document
        Dim oWordApp As Word.Application = Globals.ThisAddIn.Application
        oWordDoc = oWordApp.ActiveDocument
        ' The passed value is replaced by the document's current setting, and Finally restores it.
        ' Tracking is switched off so that rewriting fields creates no tracked revisions, and this
        ' also holds when the early Exit Sub leaves the Try.
        _bTrackRev = oWordDoc.TrackRevisions
        oWordDoc.TrackRevisions = False
        Try
            Dim sField, sPlace, sAU1ref, sCite1, sCite3, sWrapBefore, sWrapAfter As String
            Dim aFoundItems() As String
            Dim bFound As Boolean
            Dim fiCur As Word.Field
            sWrapAfter = vbCrLf
            sField = ""
            If oWordDoc.Fields.Count = 0 Then Exit Sub
            For Each fiCur In oWordDoc.Fields
                If Not IsNothing(fiCur.Code.Text) Then
                    bFound = False
                    sPlace = " ADDIN FS.CITE <FSCite>"
                    sField = fiCur.Code.Text
                    ' Only FS.CITE fields that contain <MedCite entries are rebuilt. The field
                    ' text is reassembled from a fixed prefix, each citation in order, and a
                    ' closing tag.
                    If Regex.IsMatch(sField, "FS.CITE") Then
                        If Regex.IsMatch(sField, "<MedCite") Then
                            ' Everything before the first <MedCite and after the last </MedCite> is dropped. Split
                            ' removes the marker, so it is added back to each part.
                            sField = Regex.Match(sField, "(<MedCite.*</MedCite>)").Groups(1).Value()
                            aFoundItems = Regex.Split(sField, "<MedCite")
                            For Each sCite1 In aFoundItems
                                If sCite1 <> "" Then
                                    sCite1 = "<MedCite" & sCite1
                                    sAU1ref = Regex.Match(sCite1, "<AU1>(.*)</AU1>").Groups(1).Value()
                                    If Regex.IsMatch(sAU1ref, ",") Then
                                        ' The greedy group cuts the author at the last comma; for
                                        ' example, "Smith, J" becomes "Smith", matching the cut
                                        ' applied to sAU1.
                                        sAU1ref = Regex.Match(sAU1ref, "(.*),").Groups(1).Value()
                                    End If
                                    sCite3 = Regex.Match(sCite1, "<YR>(.*)</YR>").Groups(1).Value()
                                    ' sWrapBefore holds the citation's title here.
                                    sWrapBefore = Regex.Match(sCite1, "<TI>(.*)</TI>").Groups(1).Value()
                                    ' A citation is replaced by the row's sDB entry only when
                                    ' year, first author and title all match exactly; every other
                                    ' citation is copied back unchanged.
                                    If sCite3 = sYR And sAU1ref = sAU1 And sWrapBefore = sTI Then
                                        sCite1 = sDB(nIndex)
                                        bFound = True
                                    End If
                                    sPlace &= sCite1
                                End If
                            Next
                            sPlace &= "</FSCite>"
                            ' The field code is written only if something matched, so fields with
                            ' no match keep their original text and formatting.
                            If bFound Then fiCur.Code.Text = sPlace
                        End If
                    End If
                End If
            Next fiCur
        Catch ex As Exception
            MyLog("Error...UpdateReferenceInDocumentAUTIYR")
        Finally
            oWordDoc.TrackRevisions = _bTrackRev
        End Try
    End Sub

    ''' <summary>
    ''' Runs on thread t. Word-facing and list changes go back to the pane's thread through the
    ''' delegates created here, while the scan itself works on snapshots.
    ''' </summary>
    Public Sub CheckFreeFullText()
        Try
            oCheckFiles = New CheckFiles(AddressOf CheckPDFFiles)
            ooCompleteCheckingFreePDF = New oCompleteCheckingFreePDF(AddressOf CompleteCheckingFreePDF)
            ooMyLog = New oMyLog(AddressOf MyLog)
            ooCLBSetProperty = New oCLBSetProperty(AddressOf CLBSetProperty)
            ' Row flags are switched on first, with argument 0 so highlights are kept, and this
            ' call blocks until the UI thread has done it.
            If clbDatabase.IconsOn = False Then Invoke(oCheckFiles, 0)
            Dim sDocPath As String = ""
            Dim sNewPath As String = ""
            GetPDFandFolderPath(sDocPath, sNewPath)
            ' With no folder path available, the check ends without any message.
            If sNewPath = "" Then Exit Sub
            Dim bFoundSomeFullTextFree As Boolean = False
            Try
                ' Snapshots of the items and sDB, taken on the pane's thread, give this thread and
                ' FindOnePDF a stable copy while the live list may be re-sorted.
                Dim clbTemp As New CustomCheckedListBox
                Dim sdbTemp As New ArrayList
                Invoke(New MethodInvoker(Sub()
                                             For Each it In clbDatabase.Items
                                                 clbTemp.Items.Add(it)
                                             Next
                                             For Each st In sDB
                                                 sdbTemp.Add(st)
                                             Next
                                         End Sub))
                For i As Integer = 0 To clbTemp.Items.Count - 1
                    ' Only rows that have no file yet are checked; with bCheckOnlySelected, only
                    ' rows whose highlight equals cHighlight are checked.
                    If clbTemp.GetProperty(i, pPDF) = 0 Then
                        Dim bfoundPDF As Byte = 0
                        If bCheckOnlySelected Then
                            If (clbTemp.GetProperty(i, pHighlight) = cHighlight) Then bfoundPDF = FindOnePDF(i, sDocPath, sNewPath, clbTemp, sdbTemp)
                        Else
                            bfoundPDF = FindOnePDF(i, sDocPath, sNewPath, clbTemp, sdbTemp)
                        End If
                        If bfoundPDF > 0 Then
                            If bFoundSomeFullTextFree = False Then
                                ' check to make sure index did not change due to sort
                                If Invoke(New Func(Of String)(Function() clbDatabase.GetText(i))) = clbTemp.GetText(i) Then
                                    Invoke(ooCLBSetProperty, i, pPDF, CByte(1))
                                Else
                                    bFoundSomeFullTextFree = True
                                End If
                            End If
                        End If
                    End If
                Next i
            Catch ex As Exception
                MyLog("Error...CheckFreeFullText_1")
            End Try
            ' Without a mismatch no completion message is shown, because each result was already
            ' applied.
            If bFoundSomeFullTextFree Then Invoke(ooCompleteCheckingFreePDF)
        Catch ex As Exception
            Invoke(ooMyLog, "Error...CheckFreeFullText")
        End Try
    End Sub
End Class
