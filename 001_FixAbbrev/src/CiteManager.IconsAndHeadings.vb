' Toolbar, keyboard and Word-document actions for a citation manager panel whose list control
' clbDatabase runs in step with the record list sDB. The two must stay index-aligned, so every
' routine that removes, reorders or groups rows changes both together. Sorting by year and
' grouping under headings each begin by dropping duplicate and not-in-document rows. The button
' handlers record the sort choice in SortMethod, so turning headings off can re-sort the same way.
' The icon routines look up a file for each cited reference next to the active document. A single
' background thread, held in t, runs CheckFreeFullText. Citation field codes in the document can
' also be rewritten from a record in sDB.
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions

Imports System.Threading
Imports System.Runtime.InteropServices

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' SortMethod 3 is stored so that tsbHeadings_Click can repeat this sort when headings are
    ''' switched off. Headings are rebuilt after the sort because HeadingsOn regroups whatever order
    ''' the rows are in.
    ''' </summary>
    Private Sub tsbSortYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortYear.Click
        RemoveDuplicateReferences()
        Sort3YearDown()
        If clbDatabase.HeadingsOn Then HeadingsOn()
        clbDatabase.SortMethod = 3
        tsbSortYearAscending.Image = My.Resources.IconSortYearUp24
        tsbSortYear.Image = My.Resources.IconSorYearDownPressed24
        tsbSortIndex.Image = My.Resources.IconSortIndex24
        tsbSortAuthor.Image = My.Resources.IconSortAuthor24
    End Sub
    ''' <summary>
    ''' Builds one integer key per row and passes the key array, with the last index, to SortDBn,
    ''' which reorders the rows.
    ''' </summary>
    Sub Sort4YearUp()
        Dim n As Integer
        Try
            Dim y(clbDatabase.Items.Count - 1) As Integer
            For n = 0 To clbDatabase.Items.Count - 1
                ' Val reads the digits right after the first "[" in the row text, so "Smith [2015]
                ' Title" gives 2015.
                y(n) = Val(Regex.Match(clbDatabase.GetText(n), "\[(\d+)").Groups(1).Value)
                ' A row with no number after "[" gets a key of 0 from Val. It is then given the
                ' row count instead, so in a 12-row list its key is 12.
                If y(n) = 0 Then
                    y(n) = clbDatabase.Items.Count
                End If
            Next

            SortDBn(y, clbDatabase.Items.Count - 1, False)
        Catch ex As Exception
            MyLog("Error...ToolStripButton1_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The same steps as the descending year button, but with SortMethod 4 and the ascending icon
    ''' shown pressed.
    ''' </summary>
    Private Sub tsbSortYearAscending_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortYearAscending.Click
        RemoveDuplicateReferences()
        Sort4YearUp()
        If clbDatabase.HeadingsOn Then HeadingsOn()
        clbDatabase.SortMethod = 4
        tsbSortYearAscending.Image = My.Resources.IconSortYearUpPressed24
        tsbSortYear.Image = My.Resources.IconSorYearDown24
        tsbSortIndex.Image = My.Resources.IconSortIndex24
        tsbSortAuthor.Image = My.Resources.IconSortAuthor24
    End Sub
    ''' <summary>
    ''' Keeps the first copy of each record and removes later copies from both sDB and the list.
    ''' Walking from the end means a RemoveAt never shifts an index that is still to be visited.
    ''' </summary>
    Sub RemoveDuplicateReferences2()
        Try
            For n = clbDatabase.Items.Count - 1 To 0 Step -1
                For m = n - 1 To 0 Step -1
                    ' For example, if sDB holds A, B, A, then n = 2 matches m = 0 and is removed,
                    ' which leaves A, B.
                    If sDB(n) = sDB(m) Then
                        sDB.RemoveAt(n)
                        clbDatabase.Items.RemoveAt(n)
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            MyLog("Error...RemoveDuplicateReferences")
        End Try
    End Sub
    ''' <summary>
    ''' Like RemoveDuplicateReferences2, but it first drops every row whose InDoc property is 0.
    ''' Only in-document rows are compared for duplicates.
    ''' </summary>
    Sub RemoveDuplicateReferences()
        Try
            For n = clbDatabase.Items.Count - 1 To 0 Step -1
                'if reference is n is not in doc, remove it, no need to double check references not in doc
                If clbDatabase.GetProperty(n, ReferenceAState.InDoc) = 0 Then
                    clbDatabase.Items.RemoveAt(n)
                    sDB.RemoveAt(n)
                Else
                    For m = n - 1 To 0 Step -1
                        If sDB(n) = sDB(m) Then
                            sDB.RemoveAt(n)
                            clbDatabase.Items.RemoveAt(n)
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            MyLog("Error...RemoveDuplicateReferences")
        End Try
    End Sub
    Private Sub tsbFindAbstractTaskpane_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim n As Integer
            n = clbDatabase.SelectedIndex
            Dim sPMID As String
            ' Takes the text between the first PMID tags of the selected record. Only a value that
            ' starts with 5 to 11 digits is handed to SearchPubmed.
            sPMID = Regex.Match(sDB(n), "<PMID>(.*?)</PMID>").Groups(1).Value
            If Regex.IsMatch(sPMID, "^(\d{5,11})") Then
                Globals.ThisAddIn.SearchPubmed = sPMID
            End If
        Catch ex As Exception
            MyLog("Error...tsbFindAbstractTaskpane_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when a matching file is found, and opens it when bOpen is set. With bInside the
    ''' file goes to ShowPDF, otherwise Process.Start opens it with its associated program.
    ''' sFullPath is ByRef and receives the file path, or otherwise the last folder seen whose name
    ''' starts with "ref".
    ''' </summary>
    Public Function findPDF(ByRef sFileName As String, ByRef sPath As String, ByVal bOpen As Boolean, Optional ByRef sFullPath As String = "", Optional ByVal bInside As Boolean = False) As Boolean
        Try
            Dim y As Integer
            ' The default result, so falling through both loops without a match returns False.
            findPDF = False
            Dim oFolder As New IO.DirectoryInfo(sPath)

            Dim fFiles() As IO.FileInfo
            ' Only sPath and its direct subfolders are searched. The first file named sFileName
            ' with the extension .pdf, .htm or .html, in any case, wins.
            fFiles = oFolder.GetFiles(sFileName & ".*")
            ' Any folder named "ref…" is recorded even if no file is found, so a caller can still
            ' get a folder path with a False result.
            If Regex.IsMatch(oFolder.Name, "^ref", RegexOptions.IgnoreCase) Then
                sFullPath = oFolder.FullName
            End If

            For Each fi As IO.FileInfo In fFiles
                ' With sFileName "Smith2015", the pattern accepts Smith2015.PDF or Smith2015.htm
                ' but rejects Smith2015.docx.
                If Regex.IsMatch(fi.Extension, "^\.(pdf|html?)$", RegexOptions.IgnoreCase) Then
                    sFullPath = fi.FullName
                    If bOpen Then
                        If bInside Then
                            Globals.ThisAddIn.ShowPDF(fi.FullName, sFileName)
                        Else
                            Process.Start(fi.FullName)
                        End If
                        findPDF = True
                        Exit Function
                    Else
                        findPDF = True
                        Exit Function
                    End If
                End If
            Next

            Dim dirs() As IO.DirectoryInfo = oFolder.GetDirectories
            'search inside subdirectory
            For y = 0 To dirs.Length - 1
                If Regex.IsMatch(dirs(y).Name, "^ref", RegexOptions.IgnoreCase) Then
                    sFullPath = dirs(y).FullName
                End If
                fFiles = dirs(y).GetFiles(sFileName & ".*")

                For Each fi As IO.FileInfo In fFiles
                    If Regex.IsMatch(fi.Extension, "^\.(pdf|html?)$", RegexOptions.IgnoreCase) Then
                        sFullPath = fi.FullName
                        If bOpen Then
                            If bInside Then
                                Globals.ThisAddIn.ShowPDF(fi.FullName, sFileName)
                            Else
                                Process.Start(fi.FullName)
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
            ' An exception, such as sPath not existing, is logged and reported as not found.
            MyLog("Error...findPDF")
            findPDF = False
        End Try
    End Function


    Private Sub tsbCheckPdfFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCheckPdfFiles.Click
        CheckPDFFiles()
    End Sub
    ''' <summary>
    ''' Rewrites each in-document row and sets its PDF2 and Free flags. bRemoveHighlight = 1 also
    ''' clears Highlight2. Refresh is held back during the loop and done once in Finally.
    ''' </summary>
    Sub IconsOn(Optional ByVal bRemoveHighlight As Byte = 1)
        Try
            Dim d As Word._Document = Globals.ThisAddIn.Application.ActiveDocument
            Dim bExistPath As Boolean = True
            Dim sCite, sFolderPath, sPMID, sVal As String

            sFolderPath = d.Path


            ' An unsaved document has an empty Path, so the PDF lookup is skipped for every row.
            ' The Free flag is still set.
            If sFolderPath = "" Then
                Msg.Text = "Save file"
                bExistPath = False
            End If

            clbDatabase.bHoldRefresh = True
            bInternalSelectionChange = True
            For n = 0 To clbDatabase.Items.Count - 1
                sVal = clbDatabase.GetText(n)
                ' The citation key is the text inside the first brackets with spaces removed, so
                ' "[Smith 2015]" becomes the file name "Smith2015".
                sCite = Regex.Match(sVal, "\[(.*?)\]").Groups(1).Value
                sCite = Regex.Replace(sCite, " *", "")
                If clbDatabase.GetProperty(n, ReferenceAState.InDoc) = 1 Then
                    If bRemoveHighlight = 1 Then clbDatabase.SetProperty(n, ReferenceAState.Highlight2, ReferenceAHighlightColor.NoHighlight)
                    sPMID = Regex.Match(sVal, "(\d+|<.*>)-(<|\[)").Groups(1).Value
                    'fix display text over the PDF icon
                    sVal = Regex.Replace(sVal, "(\d+|<.*>)-(<|\[)", "$2")

                    ' A VB True is -1, so negating the Boolean stores 1 for found and 0 for not
                    ' found. The same is done for the Free flag below.
                    If bExistPath Then clbDatabase.SetProperty(n, ReferenceAState.PDF2, -findPDF(sCite, sFolderPath, False, "", False))
                    ' Free is 1 only when the record carries a PMID of 4 to 9 digits.
                    clbDatabase.SetProperty(n, ReferenceAState.Free, -Regex.IsMatch(sDB(n), "<PMID>\d{4,9}</PMID>"))
                    ' The prefix captured before "-" is stripped wherever the pattern matches,
                    ' then put back once at the start of the text.
                    If sPMID <> "" Then
                        clbDatabase.SetText(n, sPMID & "-" & sVal)
                    Else
                        clbDatabase.SetText(n, sVal)
                    End If
                End If
            Next
        Catch
            MyLog("Error...IconsOn")
        Finally
            bInternalSelectionChange = False
            clbDatabase.bHoldRefresh = False
            clbDatabase.Refresh()
        End Try
    End Sub
    ''' <summary>
    ''' Toggles the icon state. The IconsOn flag and the button image change only after IconsOff or
    ''' IconsOn returns without throwing.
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
        Catch
            MyLog("Error...CheckPDFFiles")
        End Try
    End Sub
    ''' <summary>
    ''' Clears every property numbered from PDF2 through Free on every row, so it depends on the
    ''' order of those ReferenceAState members.
    ''' </summary>
    Sub IconsOff() Handles tsbRemoveIcons.Click
        Try
            For n = 0 To clbDatabase.Items.Count - 1
                Try
                    ' Set per row, and reset in Finally even when SetProperty throws, so the
                    ' selection handler is not left suppressed.
                    bInternalSelectionChange = True
                    For m = ReferenceAState.PDF2 To ReferenceAState.Free
                        clbDatabase.SetProperty(n, m, 0)
                    Next
                Finally
                    bInternalSelectionChange = False
                End Try
            Next
        Catch ex As Exception
            MyLog("Error...tsbRemoveIcons_Click")
        End Try
    End Sub

    Private Sub ebWebReqTimeOut_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ebWebReqTimeOut.TextChanged
        Try
            ' Runs on every keystroke. Each partial value is assigned to the setting and saved,
            ' and any exception is caught and logged.
            My.Settings.WebTimeOut = ebWebReqTimeOut.Text
            My.Settings.Save()
        Catch ex As Exception
            MyLog("Error...ebWebReqTimeOut_TextChanged")
        End Try
    End Sub

    Private Sub tbPDFDLTimeOut_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPDFDLTimeOut.TextChanged
        Try
            My.Settings.PDFDownloadTimeOut = tbPDFDLTimeOut.Text
            My.Settings.Save()
        Catch ex As Exception
            MyLog("Error...ebWebReqTimeOut_TextChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Regroups the rows under their Head values in alphabetical order. Each group starts with a
    ''' header row and has an empty string at the matching place in sDB, so the two lists stay
    ''' aligned.
    ''' </summary>
    Sub HeadingsOn()
        Try
            Dim bHeadingExists As Boolean
            ' The fixed sizes allow up to 1000 rows and 99 distinct headings. Beyond that, an
            ' index error is caught and logged before the list is cleared, so the list is left as
            ' it was.
            Dim y(999) As String
            Dim sHeading, sSectionHeader(9), arrHeading(99) As String
            Dim n, nHeadingIndex As Integer

            RemoveDuplicateReferences()
            For n = clbDatabase.Items.Count - 1 To 0 Step -1
                y(n) = Regex.Match(sDB(n), "<Head>(.*)</Head>").Groups(1).Value
                ' Records with no Head tag, or an empty one, are grouped as "Unclassified".
                If y(n) = "" Then y(n) = "Unclassified"
            Next
            For n = 0 To clbDatabase.Items.Count - 1
                bHeadingExists = False
                For m = 1 To nHeadingIndex
                    If y(n) = arrHeading(m) Then
                        bHeadingExists = True
                        Exit For
                    End If
                Next
                If bHeadingExists = False Then
                    nHeadingIndex += 1
                    arrHeading(nHeadingIndex) = y(n)
                End If
            Next

            Dim sDBVal As New ArrayList

            Dim tempCLB As New CustomCheckedListBox
            ReDim Preserve arrHeading(nHeadingIndex)
            ' Slot 0 is never filled and stays Nothing, so it sorts first and slots 1 to
            ' nHeadingIndex hold the headings alphabetically. For example, Methods, Unclassified,
            ' Background becomes Nothing, Background, Methods, Unclassified.
            Array.Sort(arrHeading)
            For idxCurHeading = 1 To nHeadingIndex
                sDBVal.Add("")
                sHeading = arrHeading(idxCurHeading)
                ' The header row is the heading text behind eight null characters. The empty
                ' string added to sDBVal above keeps its index in line with sDB.
                tempCLB.Items.Add(vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar & sHeading)
                For n = 0 To clbDatabase.Items.Count - 1
                    ' Within a group, rows keep the order they had before grouping, so a prior
                    ' year or author sort is preserved.
                    If y(n) = sHeading Then
                        sDBVal.Add(sDB(n))
                        tempCLB.Items.Add(clbDatabase.Items(n))
                    End If
                Next
            Next
            clbDatabase.Items.Clear()
            Dim objArrayItem As Object
            ' The regrouped rows are built in tempCLB first, so clbDatabase is cleared only after
            ' grouping succeeds.
            For Each objArrayItem In tempCLB.Items
                clbDatabase.Items.Add(objArrayItem)
            Next
            sDB = sDBVal
        Catch
            MyLog("Error...HeadingsOn")
        End Try
    End Sub
    Private Sub tsbHeadings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbHeadings.Click
        Try
            If clbDatabase.HeadingsOn Then
                clbDatabase.HeadingsOn = False
                tsbHeadings.Image = My.Resources.IconHeading22

                ' Header rows are not removed directly here. Only rows whose InDoc property is 0
                ' are dropped, from both lists, before the remembered sort is applied.
                For n = clbDatabase.Items.Count - 1 To 0 Step -1
                    If clbDatabase.GetProperty(n, ReferenceAState.InDoc) = 0 Then
                        clbDatabase.Items.RemoveAt(n)
                        sDB.RemoveAt(n)
                    End If
                Next

                ' A SortMethod outside 1 to 4 leaves the rows in their current order.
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

    Private Sub clbDatabase_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles clbDatabase.KeyDown
        Try
            If e.KeyCode = Keys.P Then If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then OpenPDF(False)
            If e.KeyCode = Keys.W Then If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then OpenWeb(True)
            If e.KeyCode = Keys.H Then If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then HighlightInDoc(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
            If e.KeyCode = Keys.C Then If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then CopyPath()
            If e.KeyCode = Keys.I Then If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then InsertInDoc()
            If e.KeyCode = Keys.Q Then
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then
                    ' Ctrl+Shift+Q stops the background check, and Ctrl+Q without Shift starts it.
                    If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) <> 0 Then
                        StopCheckingPDF()
                    Else
                        StartCheckingPDF()
                    End If
                End If
            End If
        Catch ex As Exception
            MyLog("Error...clbDatabase_KeyDown")
        End Try
    End Sub
    ''' <summary>
    ''' Only one CheckFreeFullText thread is kept in t. A live thread is left running; a finished
    ''' one is replaced by a fresh thread, and no message is shown in that case.
    ''' </summary>
    Sub StartCheckingPDF()
        Try

            If IsNothing(t) Then
                t = New Threading.Thread(AddressOf CheckFreeFullText)

                t.Start()
                Msg.Text = "Checking Free PDF.."
            Else
                If t.IsAlive Then
                    Msg.Text = "Already checking"
                Else
                    Try
                        t.Abort()
                        t = Nothing
                        t = New Threading.Thread(AddressOf CheckFreeFullText)

                        t.Start()
                    Catch ex2 As Exception
                        MyLog("Error...StartCheckingPDF-ex2")
                    End Try
                End If
            End If
        Catch ex As Exception
            MyLog("Error...StartCheckingPDF")
        End Try
    End Sub
    ''' <summary>
    ''' Clearing t in both branches lets the next StartCheckingPDF create a new thread instead of
    ''' reporting one as already running.
    ''' </summary>
    Sub StopCheckingPDF()
        Try
            If IsNothing(t) = False Then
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
    ''' Sets a property on the clbDatabase row whose text matches row nIndex of CLB. The same index
    ''' is tried first; otherwise the first row with equal text is used. If no row has that text,
    ''' nothing is set.
    ''' </summary>
    Public Sub CLBDatabaseSetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal nVal As Integer, ByRef CLB As CustomCheckedListBox)
        Try
            If clbDatabase.GetText(nIndex) = CLB.GetText(nIndex) Then
                clbDatabase.SetProperty(nIndex, nProp, nVal)
            Else
                For nCurIdx As Integer = 0 To clbDatabase.Items.Count - 1
                    If clbDatabase.GetText(nCurIdx) = CLB.GetText(nIndex) Then
                        clbDatabase.SetProperty(nCurIdx, nProp, nVal)
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            MyLog("Error...CLBDatabaseSetProperty")
        End Try
    End Sub
    ''' <summary>
    ''' Reruns IconsOn with its default, which clears highlights and recomputes the flags, and then
    ''' reports completion.
    ''' </summary>
    Sub CompleteCheckingFreePDF()
        Try
            IconsOn()
            Msg.Text = "Completed Checking Free PDF"
        Catch ex As Exception
            MyLog("Error...CompleteCheckingFreePDF")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces every citation whose first author, year and title equal the arguments with the full
    ''' record sDB(nIndex), in every FS.CITE field of the active document.
    ''' </summary>
    Sub UpdateReferenceInDocumentAUTIYR(ByVal sAU1 As String, ByVal sYR As String, ByVal sTI As String, ByVal nIndex As Integer, ByVal _bTrackRev As Boolean)
        ' Cut at its last comma, as each citation's first author is below.
        sAU1 = Regex.Replace(sAU1, "(.*),.*", "$1")
        Dim wd As Word.Application
        wd = Globals.ThisAddIn.Application
        Dim d As Word._Document = wd.ActiveDocument

        ' The passed _bTrackRev value is replaced with the document's current setting. Finally
        ' restores that setting, which also covers the early Exit Sub when there are no fields.
        _bTrackRev = d.TrackRevisions
        ' Tracking is turned off so that rewriting field codes is not recorded as revisions.
        d.TrackRevisions = False

        Dim sNewCite As String = ""
        Try
            Dim chkfield As Boolean
            Dim y() As String
            Dim xfield As Word.Field
            Dim sCite, sNewFSCite, sCurCite As String
            Dim sCiteAU1, sCiteYR, sCiteTI As String

            If d.Fields.Count = 0 Then Exit Sub
            For Each xfield In d.Fields
                If Not IsNothing(xfield.Code.Text) Then
                    chkfield = False

                    sNewFSCite = " ADDIN FS.CITE <FSCite>"

                    sNewCite = xfield.Code.Text
                    If Regex.IsMatch(sNewCite, "FS.CITE") AndAlso Regex.IsMatch(sNewCite, "<MedCite") Then
                        ' The greedy match spans from the first MedCite opening tag to the last
                        ' closing tag. Splitting on "<MedCite" yields an empty leading piece,
                        ' which is skipped, and each other piece gets its tag put back.
                        sNewCite = Regex.Match(sNewCite, "(<MedCite.*</MedCite>)").Groups(1).Value
                        y = Regex.Split(sNewCite, "<MedCite")
                        For Each sCite In y
                            If sCite <> "" Then
                                sCurCite = "<MedCite" & sCite
                                sCiteAU1 = Regex.Match(sCurCite, "<AU1>(.*)</AU1>").Groups(1).Value
                                ' The author is cut at the last comma, so "Smith, J" and "Smith,
                                ' J, Jr" become "Smith" and "Smith, J". This is the same cut
                                ' applied to sAU1.
                                If Regex.IsMatch(sCiteAU1, ",") Then
                                    sCiteAU1 = Regex.Match(sCiteAU1, "(.*),").Groups(1).Value
                                End If
                                sCiteYR = Regex.Match(sCurCite, "<YR>(.*)</YR>").Groups(1).Value
                                sCiteTI = Regex.Match(sCurCite, "<TI>(.*)</TI>").Groups(1).Value


                                ' All three fields must match exactly. A matching citation is
                                ' swapped for the whole sDB record, and the others are copied
                                ' unchanged.
                                If sCiteYR = sYR And sCiteAU1 = sAU1 And sCiteTI = sTI Then
                                    sCurCite = sDB(nIndex)
                                    chkfield = True
                                End If
                                sNewFSCite &= sCurCite
                            End If
                        Next

                        sNewFSCite &= "</FSCite>"
                        ' The field code is rewritten only when at least one citation matched, so
                        ' fields without a match keep their original text.
                        If chkfield Then xfield.Code.Text = sNewFSCite
                    End If
                End If
            Next

        Catch
            MyLog("Error...UpdateReferenceInDocumentAUTIYR")
        Finally
            d.TrackRevisions = _bTrackRev
        End Try
    End Sub

End Class
