Imports Microsoft.Office.Interop
Imports word = Microsoft.Office.Interop.Word
Imports System.Security
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region "Introduction"
#End Region


#Region "Common"


    ''' <summary>
    ''' Several ByRef arguments come back changed: sAU1 becomes the bare surname, each sAUs entry
    ''' becomes "Last, A. B.", sVO and sPG change for aheadofprint, and ID returns the index when
    ''' passed as -1. ID &gt; -1 with bForceUpdate 0 only fills empty fields of that record.
    ''' bForceUpdate 1 or 2 replaces the record. Otherwise ID -2 or -1 adds a new entry unless a
    ''' matching one exists.
    ''' </summary>
    Public Sub AddRef(ByRef sAU1 As String, ByRef sYR As String, ByRef sAUs() As String, ByRef nAU As Integer, Optional ByRef sTI As String = "", Optional ByRef sJN As String = "", Optional ByRef sVO As String = "", Optional ByRef sPG As String = "", Optional ByRef sPMID As String = "", Optional ByRef sAbstract As String = "", Optional ByRef sPST As String = "", Optional ByRef ID As Integer = -2, Optional ByRef sNotes As String = "", Optional ByRef sHead As String = "", Optional ByVal bForceUpdate As Byte = 0)
        'Procedure to add a reference to the database
        Try
            Dim DocApp2 As word.Application = Globals.ThisAddIn.Application
            Dim myDoc As word.Document = DocApp2.ActiveDocument

            If sAU1 = "" Then : sAU1 = "NoAuthors" : End If
            ' Keeps everything before the last comma and drops its spaces, e.g. "van der Berg, J"
            ' becomes "vanderBerg", so the surname stays one word for the author sort.
            If InStr(sAU1, ",") Then : sAU1 = Regex.Match(sAU1, "(.*),").Groups(1).Value : sAU1 = Regex.Replace(sAU1, " ", "") : End If
            ' Keeps the text before the first space, e.g. "Smith JA" becomes "Smith".
            If Regex.IsMatch(sAU1, " ") Then : sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value : End If

            Dim nn As Integer
            Dim sFirstInit As String = ""
            Dim sFirstName As String = ""
            Dim sLastName As String = ""

            'Make sure all authors are in the form author, A.B.
            Dim i As Integer = 1
            ' An empty sAUs(0) means the authors start at index 1. In both cases nAU is used as
            ' the last index, not as a count.
            If Not sAUs(0) = "" Then : i = 0 : End If
            For nn = i To nAU
                If Regex.IsMatch(sAUs(nn), ",") Then
                    sLastName = Regex.Match(sAUs(nn), "(.*?),").Groups(1).Value
                    sFirstInit = Regex.Match(sAUs(nn), ", ?(.*)").Groups(1).Value
                    ' With a comma, first names shrink to initials, e.g. "Smith, John Adam" gives
                    ' "J A", then "J. A. " on the next line, stored as "Smith, J. A.".
                    sFirstInit = Regex.Replace(sFirstInit, "([A-Z])[a-z]*", "$1")
                    sFirstInit = Regex.Replace(sFirstInit, "([A-Z])\.? ?", "$1. ")
                Else
                    ' Without a comma the initials are expected to follow the surname already,
                    ' e.g. "Smith JA" gives "Smith" and "J. A. ".
                    sLastName = Regex.Match(sAUs(nn), "(.*?),? ").Groups(1).Value
                    sFirstInit = Regex.Match(sAUs(nn), ".*? (.*)").Groups(1).Value
                    sFirstInit = Regex.Replace(sFirstInit, "([A-Z])\.? ?", "$1. ")
                End If
                HTML2Txt(sLastName)
                sAUs(nn) = sLastName & ", " & RTrim(sFirstInit)
            Next 'nn

            'Prepare the authors list to be added to the record
            Dim sAuthors As String = ""
            For nn = i To nAU
                ' Gives e.g. "<AU>Smith, J. A.</AU><AU>Doe, B.</AU>".
                sAuthors = sAuthors & "<AU>" & sAUs(nn) & "</AU>"
            Next 'nn

            'change Volume if Journal is in Press
            If sPST = "aheadofprint" Then : sVO = "In Press" : sPG = "Online" : End If

            If ID > -1 And bForceUpdate = 0 Then
                'This is a special case that applies when a BookCollection was selected from the reference manager that was spread over multiple entries and we're updating:
                'Change the entry but do not add to the collection (it already exists)
                'Changing Last author to add Initials
                Dim sOriginal As String
                Dim sDBVolume As String
                Dim sDBPage As String
                Dim sDBPMID As String
                Dim sDBJournal As String
                Dim sDBAuthors As String
                Dim sDBNotes As String
                Dim sDBHead As String

                sOriginal = sDB(ID)
                ' Each tag occurs once per record built by this routine, so the greedy group takes
                ' exactly that field.
                sDBVolume = Regex.Match(sOriginal, "<VO>(.*)</VO>").Groups(1).Value
                sDBPage = Regex.Match(sOriginal, "<PG>(.*)</PG>").Groups(1).Value
                sDBPMID = Regex.Match(sOriginal, "<PMID>(.*)</PMID>").Groups(1).Value
                sDBJournal = Regex.Match(sOriginal, "<JN>(.*)</JN>").Groups(1).Value
                sDBAuthors = Regex.Match(sOriginal, "<AUS>(.*)</AUS>").Groups(1).Value
                sDBNotes = Regex.Match(sOriginal, "<Notes>(.*)</Notes>").Groups(1).Value
                sDBHead = Regex.Match(sOriginal, "<Head>(.*)</Head>").Groups(1).Value

                ' A stored "In Press" volume or "Online" page counts as empty, so a later call
                ' with the published details fills them in.
                If sDBVolume = "" Or sDBVolume = "In Press" Then : sOriginal = Regex.Replace(sOriginal, "<VO>.*</VO>", "<VO>" & sVO & "</VO>") : End If
                If sDBPage = "" Or sDBPage = "Online" Then : sOriginal = Regex.Replace(sOriginal, "<PG>(.*)</PG>", "<PG>" & sPG & "</PG>") : End If
                If sDBPMID = "" Then : sOriginal = Regex.Replace(sOriginal, "<PMID>(.*)</PMID>", "<PMID>" & sPMID & "</PMID>") : End If
                If sDBJournal = "" Then : sOriginal = Regex.Replace(sOriginal, "<JN>(.*)</JN>", "<JN>" & sJN & "</JN>") : End If
                If sDBAuthors = "" Then : sOriginal = Regex.Replace(sOriginal, "<AUS>(.*)</AUS>", "<AUS>" & sAuthors & "</AUS>") : End If
                If sDBNotes = "" Then : sOriginal = Regex.Replace(sOriginal, "<Notes>(.*)</Notes>", "<Notes>" & sNotes & "</Notes>") : End If
                If sDBHead = "" Then : sOriginal = Regex.Replace(sOriginal, "<Head>(.*)</Head>", "<Head>" & sHead & "</Head>") : End If
                sDB(ID) = sOriginal
                clbDatabase.SelectedIndex = ID
                clbDatabase.SetProperty(clbDatabase.Items.Count - 1, 4, 7)
                If Globals.ThisAddIn.TaskPaneRefMan.Visible = True Then : Globals.ThisAddIn.RefManReference = sDB(clbDatabase.SelectedIndex) : End If
            Else
                ' Display text such as "[2010 Smith] Title". It is also the key for the duplicate
                ' check, so two references with the same year, first author and title count as one
                ' even if other fields differ.
                Dim sFirstPart As String = "[" & sYR & " " & sAU1 & "] " & sTI
                'Prepare the reference to be added to the record
                Dim sReference As String = "<MedCite><AU1>" & sAU1 & "</AU1><YR>" & sYR & "</YR><AUS>" & sAuthors & "</AUS><TI>" & sTI & "</TI><JN>" & sJN & "</JN><PG>" & sPG & "</PG><PMID>" & sPMID & "</PMID><VO>" & sVO & "</VO><Notes>" & sNotes & "</Notes><Head>" & sHead & "</Head></MedCite>"

                ' Both update modes overwrite the whole record. Mode 2 reads the old record before
                ' overwriting it, because the document update uses the previous text to find the
                ' citations to change.
                If bForceUpdate = 1 Then
                    'Update the database item with the ID sent to the AddRef procedure bypassing the user dialog
                    'The reference in the document will also be updated with current database info
                    sDB.Item(ID) = sReference
                    clbDatabase.SelectedIndex = ID
                    clbDatabase.SetProperty(clbDatabase.Items.Count - 1, 4, 7)
                    If Globals.ThisAddIn.TaskPaneRefMan.Visible = True Then : Globals.ThisAddIn.RefManReference = sDB(clbDatabase.SelectedIndex) : End If
                    ' The display text is rebuilt because year, author or title may have changed.
                    clbDatabase.Items.Item(ID) = c10000000 & sFirstPart

                    'Now update all reference with the same PMID in all linked documents
                    UpdateRefInDocumentPMID(ID, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)

                ElseIf bForceUpdate = 2 Then
                    'requires 2 extra variables:
                    'Local variable for the original reference string (to be used as a criterium when updating)
                    'sDB that contains ID
                    Dim sOriginalString As Object = sDB(ID)

                    'Update the database item with the ID sent to the AddRef procedure bypassing the user dialog
                    'The reference in the document will also be updated with current database info. The previous contents of the reference  (before database item update) will be use as a criterium for the update
                    sDB.Item(ID) = sReference
                    clbDatabase.SelectedIndex = ID
                    clbDatabase.SetProperty(clbDatabase.Items.Count - 1, 4, 7)
                    If Globals.ThisAddIn.TaskPaneRefMan.Visible = True Then : Globals.ThisAddIn.RefManReference = sDB(clbDatabase.SelectedIndex) : End If
                    clbDatabase.Items.Item(ID) = c10000000 & sFirstPart

                    'Update all references in all open AND linked documents
                    UpdateRefInDocumentsDB(ID, sOriginalString, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                Else

                    Dim bAlready As Boolean = False
                    If ID = -2 Then
                        'Check a reference is already in the database and ask whether the ref needs to be added again
                        For Each dtext As Object In clbDatabase.Items
                            ' Substring match on the raw item text, prefix included.
                            If InStr(dtext, sFirstPart) Then : bAlready = True : Exit For : End If
                        Next
                        If Not bAlready = True Then
                            clbDatabase.Items.Add(c10000000 & sFirstPart)
                            sDB.Add(sReference)
                        End If
                        ' The last item is selected whether or not a new one was added.
                        clbDatabase.SelectedIndex = clbDatabase.Items.Count - 1
                        clbDatabase.SetProperty(clbDatabase.Items.Count - 1, 4, 7)
                        If Globals.ThisAddIn.TaskPaneRefMan.Visible = True Then : Globals.ThisAddIn.RefManReference = sDB(clbDatabase.SelectedIndex) : End If
                    ElseIf ID = -1 Then
                        'Check a reference is already in the database and if so, return its value via the reference ID

                        For nn = 0 To clbDatabase.Items.Count - 1
                            If InStr(clbDatabase.GetText(nn), sFirstPart) Then : bAlready = True : ID = nn : Exit For : End If
                        Next
                        If Not bAlready = True Then
                            clbDatabase.Items.Add(c10000000 & sFirstPart)
                            ID = clbDatabase.Items.Count - 1
                            sDB.Add(sReference)
                        End If
                        clbDatabase.SelectedIndex = clbDatabase.Items.Count - 1
                        clbDatabase.SetProperty(clbDatabase.Items.Count - 1, 4, 7)
                        If Globals.ThisAddIn.TaskPaneRefMan.Visible = True Then : Globals.ThisAddIn.RefManReference = sDB(clbDatabase.SelectedIndex) : End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged. ByRef arguments may already have been rewritten by then.
            MyLog("Error...AddRef")
        End Try
    End Sub

    'Array sort routines
    '-----------------------------------------------------------
    'Sort Database routine following a number array
    Public Sub SortDBn(ByRef n() As Integer, ByVal nCount As Integer, Optional ByRef bDescending As Boolean = False)

        Try
            bInternalSelectionChange = True
            ' Tags the selected item so the Finally block can find it after the move and select it
            ' again.
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, 5, 1)
            Dim nn As Integer
            ' Array.Sort reorders its key array in place, so a copy of the keys is needed to sort
            ' sDB the same way. Sorting identical keys with the same algorithm gives the same
            ' order for both arrays, which keeps list items and records paired. The caller's array
            ' is left sorted.
            Dim n1(nCount) As Integer
            For nn = 0 To nCount
                n1(nn) = n(nn)
            Next
            Dim sText(nCount) As String
            Dim s1(nCount) As String

            For nn = 0 To nCount
                sText(nn) = clbDatabase.Items(nn)
                s1(nn) = sDB(nn)
            Next
            ' nCount is the last index, so nCount + 1 elements are sorted.
            System.Array.Sort(n, sText, 0, nCount + 1)
            System.Array.Sort(n1, s1, 0, nCount + 1)

            If bDescending = True Then
                ' Descending order is the ascending result copied back in reverse.
                For nn = 0 To nCount
                    clbDatabase.Items(nn) = sText(nCount - nn)
                    sDB(nn) = s1(nCount - nn)
                Next
            Else
                For nn = 0 To nCount
                    clbDatabase.Items(nn) = sText(nn)
                    sDB(nn) = s1(nn)
                Next
            End If
        Catch ex As Exception
            MyLog("Error...SortDBn_1")
        Finally
            'reset table to initial settings (only one checkbox item bxSelect can be selected)
            Try
                For i As Integer = 0 To clbDatabase.Items.Count - 1
                    If clbDatabase.GetProperty(i, 5) = 1 Then
                        clbDatabase.SelectedIndex = i
                        clbDatabase.SetProperty(i, 5, 0)
                    End If
                Next
            Catch ex As Exception
                MyLog("Error...SortDBn_2")
            End Try
            bInternalSelectionChange = False
        End Try

    End Sub
    'Sort Database routine following a string array
    Public Sub SortDBs(ByRef s() As String, ByVal nCount As Integer, Optional ByVal bDescending As Boolean = False)

        Try
            bInternalSelectionChange = True
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, 5, 1)
            Dim nn As Integer
            ' Same pairing scheme as SortDBn, with string keys.
            Dim s2(nCount) As String
            For nn = 0 To nCount
                s2(nn) = s(nn)
            Next
            Dim sText(nCount) As String
            Dim s1(nCount) As String

            For nn = 0 To nCount
                sText(nn) = clbDatabase.Items(nn)
                s1(nn) = sDB(nn)
            Next
            System.Array.Sort(s, sText, 0, nCount + 1)
            System.Array.Sort(s2, s1, 0, nCount + 1)

            If bDescending = True Then
                For nn = 0 To nCount
                    clbDatabase.Items(nn) = sText(nCount - nn)
                    sDB(nn) = s1(nCount - nn)
                Next
            Else
                For nn = 0 To nCount
                    clbDatabase.Items(nn) = sText(nn)
                    sDB(nn) = s1(nn)
                Next
            End If
        Catch ex As Exception
            MyLog("Error...SortDBs_1")
        Finally
            'reset table to initial settings (only one checkbox item bxSelect can be selected)
            Try
                For i As Integer = 0 To clbDatabase.Items.Count - 1
                    If clbDatabase.GetProperty(i, 5) = 1 Then
                        clbDatabase.SelectedIndex = i
                        clbDatabase.SetProperty(i, 5, 0)
                    End If
                Next
            Catch ex As Exception
                MyLog("Error...SortDBs_2")
            End Try
            bInternalSelectionChange = False
        End Try

    End Sub
    'Sort 1 Index (number between square brackets is the citation number in the order of citation, up or down
    Public Sub Sort1Index()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            Dim n(nCount) As Integer
            For i As Integer = 0 To nCount
                ' Reads a leading citation number, e.g. "12-[2010 Smith] ..." gives 12. Val of an
                ' empty match is 0, so a missing number and a number 0 both get nCount + 1 and
                ' sort after citation numbers up to the item count.
                n(i) = Val(Regex.Match(clbDatabase.GetText(i), "^(\d+)-(<|\[)").Groups(1).Value)
                If n(i) = 0 Then
                    n(i) = nCount + 1 'prevents sort errors with items with no number at the start when the number array is not filled with regex results, i.e. e.g. [LiX] sorts  up in 0 index and down in last index after ones with 0 would not have been found
                End If
            Next
            SortDBn(n, nCount, False)
        Catch ex As Exception
            MyLog("Error...tsbSortIndex_Click")
        End Try
    End Sub

    Private Sub tsbSortIndex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortIndex.Click
        ' Duplicates are removed before sorting, so the sort and the headings work on the cleaned
        ' list.
        RemoveDuplicateReferences()
        Sort1Index()
        If clbDatabase.HeadingsOn = True Then : HeadingsOn()
        End If
        ' Records the current sort as 1 to 4, matching the Sort routines.
        clbDatabase.SortMethod = 1
        tsbSortYearAscending.Image = My.Resources.IconSortYearUp24
        tsbSortYear.Image = My.Resources.IconSortYearUp24
        tsbSortIndex.Image = My.Resources.IconSortIndexPressed24
        tsbSortAuthor.Image = My.Resources.IconSortAuthor24
    End Sub
    'Sort 2 Author (sort alphabetically within each author section)
    Public Sub Sort2Author()
        'Procedure to sort alphabetically
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            Dim s(nCount) As String
            Dim i As Integer
            For i = 0 To nCount
                ' Takes the letters just before the first "]", e.g. "[2010 Smith]" gives "Smith".
                ' Entries without a match get an empty key and sort first.
                s(i) = Regex.Match(clbDatabase.GetText(i), "([A-Za-z]+)\]").Groups(1).Value
            Next
            SortDBs(s, nCount)
        Catch ex As Exception
            MyLog("Error...tsbSortAuthor_Click")
        End Try
    End Sub

    Private Sub tsbSortAuthor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortAuthor.Click
        RemoveDuplicateReferences()
        Sort2Author()
        If clbDatabase.HeadingsOn = True Then : HeadingsOn()
        End If
        clbDatabase.SortMethod = 2
        tsbSortYearAscending.Image = My.Resources.IconSortYearUp24
        tsbSortYear.Image = My.Resources.IconSortYearUp24
        tsbSortIndex.Image = My.Resources.IconSortIndex24
        tsbSortAuthor.Image = My.Resources.IconSortAuthorPressed24
    End Sub
    'Sort 3 Year with latest on top
    Public Sub Sort3YearDown()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            Dim n(nCount) As Integer
            For i As Integer = 0 To nCount
                ' Takes the first digits after a "[", e.g. "12-[2010 Smith]" gives 2010. Entries
                ' without a year get nCount + 1 as their key, which is compared against the year
                ' values.
                n(i) = Val(Regex.Match(clbDatabase.GetText(i), "\[(\d+)").Groups(1).Value)
                If n(i) = 0 Then
                    n(i) = nCount + 1 'prevents sort errors...see above
                End If
            Next
            SortDBn(n, nCount, False)
        Catch ex As Exception
            MyLog("Error...tsbSortYear_Click")
        End Try
    End Sub

    Private Sub tsbSortYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortYear.Click
        RemoveDuplicateReferences()
        Sort3YearDown()
        If clbDatabase.HeadingsOn = True Then : HeadingsOn()
        End If
        clbDatabase.SortMethod = 3
        tsbSortYearAscending.Image = My.Resources.IconSortYearUp24
        tsbSortYear.Image = My.Resources.IconSorYearDownPressed24
        tsbSortIndex.Image = My.Resources.IconSortIndex24
        tsbSortAuthor.Image = My.Resources.IconSortAuthor24
    End Sub
    'Sort 4 Year with latest on bottom
    Public Sub Sort4YearUp()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            Dim n(nCount) As Integer
            For i As Integer = 0 To nCount
                n(i) = Val(Regex.Match(clbDatabase.GetText(i), "\[(\d+)").Groups(1).Value)
                If n(i) = 0 Then
                    n(i) = nCount + 1 'prevents sort errors...see above
                End If
            Next
            ' Same keys as Sort3YearDown with the order reversed.
            SortDBn(n, nCount, True)
        Catch ex As Exception
            MyLog("Error...ToolStripButton1_Click")
        End Try
    End Sub

    Private Sub tsbSortYearAscending_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortYearAscending.Click
        RemoveDuplicateReferences()
        Sort4YearUp()
        If clbDatabase.HeadingsOn = True Then : HeadingsOn()
        End If
        clbDatabase.SortMethod = 4
        tsbSortYearAscending.Image = My.Resources.IconSortYearUpPressed24
        tsbSortYear.Image = My.Resources.IconSorYearDown24
        tsbSortIndex.Image = My.Resources.IconSortIndex24
        tsbSortAuthor.Image = My.Resources.IconSortAuthor24
    End Sub
#End Region

    ''' <summary>Removes all reference duplicates</summary>
    Public Sub RemoveDuplicateReferences2()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            ' Walking down from the end means a removal only shifts indices that were already
            ' visited. The later copy of a record is removed and the earliest one is kept.
            For i As Integer = nCount To 0 Step -1
                For nn As Integer = i - 1 To 0 Step -1
                    If sDB(i) = sDB(nn) Then
                        sDB.RemoveAt(i)
                        clbDatabase.Items.RemoveAt(i)
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            MyLog("Error...RemoveDuplicateReferences")
        End Try
    End Sub
#Region "remove duplicates"

    'Modified routine to remove duplicates
    'Checks for duplicates of an entry (now first based on a revision > 0 since previously added only version of duplicate has revision)

    ''' <summary>Removes all reference duplicates</summary>
    Public Sub RemoveDuplicateReferences()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            For i As Integer = nCount To 0 Step -1
                'Start from the top of the list. Do a quick check on the revision property
                'Unfortunately, this property is not always reliable (e.g. when deleting a record it goes to 0 and its copy keeps the old nr of revisions)
                If clbDatabase.GetProperty(i, 1) = 0 Then
                    clbDatabase.Items.RemoveAt(i)
                    sDB.RemoveAt(i)
                Else
                    ' Only records with identical full text count as duplicates. The later one
                    ' goes, at the same index in sDB and the list.
                    For nn As Integer = i - 1 To 0 Step -1
                        If sDB(i) = sDB(nn) Then
                            sDB.RemoveAt(i)
                            clbDatabase.Items.RemoveAt(i)
                            Exit For
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            MyLog("Error...RemoveDuplicateReferences")
        End Try
    End Sub

#End Region

End Class
