' Inserts citation fields into the active Word document from the entries highlighted in the pane's
' list. In that list, clbDatabase item N pairs with sDB entry N. The code also refreshes
' highlighted entries from PubMed on a background thread, and handles the list's context-menu
' actions for merging and finding references. InsertInDoc writes each entry's stored text into an
' ADDIN FS.CITE field code between FSCite tags. StartUpdatingRefs runs CheckPubmedForUpdate on the
' single thread held in t, which fetches each highlighted PMID through OneCriteria; OneCriteria
' parses the MEDLINE text and has AddRefOneCriteria rebuild it as a MedCite record, with list
' changes marshalled back to the pane's thread by Invoke. HighlightInDoc matches list entries to
' document fields by first author, year and title.
Imports System.Text.RegularExpressions

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds one field for all highlighted entries. The code holds each entry's sDB text in list
    ''' order. Unless bUpdateWhenInsertingRef is set, the visible result is a bracketed,
    ''' comma-joined list of the number or angle-bracket label that starts each item's text.
    ''' </summary>
    Public Sub InsertInDoc()

        Dim field As Microsoft.Office.Interop.Word.Field
        Dim Count As Integer
        Dim CitePrefix As String
        Dim sSelection As Microsoft.Office.Interop.Word.Selection
        Dim RID, sAUs As String
        Dim sAU As String
        Dim nCount As Integer
        Try
            CitePrefix = " ADDIN FS.CITE <FSCite>"
            RID = ""
            Count = 0
            sSelection = Globals.ThisAddIn.Application.Selection
            ' The selected item is highlighted first so it is cited even when nothing else was
            ' marked; RemoveAllHighlightInList at the end clears these marks again.
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, pHighlight, cHighlight)

            'get the RID from all ticked refs
            For nCount = 0 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(nCount, pHighlight) = cHighlight Then 'need to find only highlight ref
                    CitePrefix = CitePrefix & sDB.Item(nCount)

                    If bUpdateWhenInsertingRef = False Then
                        Count = Count + 1
                        sAUs = clbDatabase.GetText(nCount)

                        sAU = ""
                        ' Example: an item reading "12-Smith..." gives 12 and one reading "<Smith
                        ' 2010>-..." gives Smith 2010, so the result becomes [12,Smith 2010]; an
                        ' item matching neither pattern adds an empty label.
                        If Regex.IsMatch(sAUs, "^\d+-") = True Then 'found numeric RID
                            sAU = Regex.Match(sAUs, "^(\d+)-").Groups(1).Value
                        ElseIf Regex.IsMatch(sAUs, "^<.+>-") = True Then
                            sAU = Regex.Match(sAUs, "^<(.+)>-").Groups(1).Value
                        End If
                        If RID = "" Then
                            RID = sAU
                        Else
                            RID = RID & "," & sAU
                        End If

                    End If
                End If
            Next
            CitePrefix = CitePrefix & "</FSCite>"

            ' The result text is set before the code, and ShowCodes is turned off, so the citation
            ' displays as its result rather than as the stored entries.
            field = sSelection.Fields.Add(sSelection.Range, 68)
            If bUpdateWhenInsertingRef = True Then
                field.Result.Text = ""
            Else
                ' When no label was found, the result shows the number of highlighted items
                ' followed by r, such as [2r] for two items.
                If RID = "" Then RID = Format(Count, "") & "r"
                field.Result.Text = "[" & RID & "]"
            End If
            field.Code.Text = CitePrefix
            field.ShowCodes = False
            ' In update mode the result was left blank above, and UpdateDocAndList is called with
            ' the document's current revision-tracking setting.
            If bUpdateWhenInsertingRef = True Then
                UpdateDocAndList(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
            End If
            RemoveAllHighlightInList()
        Catch ex As Exception
            MyLog("Error...InsertInDoc")
        End Try
    End Sub

    Private Sub GetInTaskpaneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetInTaskpaneToolStripMenuItem.Click
        OpenPMIDInPubmed()
    End Sub


    Private Sub UpdateReferenceFromPubmedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateReferenceFromPubmedToolStripMenuItem.Click
        StartUpdatingRefs()
    End Sub

    ''' <summary>
    ''' Keeps at most one update thread in t: a running thread is left alone and reported, while a
    ''' finished one is discarded and replaced by a fresh thread running CheckPubmedForUpdate.
    ''' </summary>
    Public Sub StartUpdatingRefs()
        Try
            If IsNothing(t) Then
                t = New Threading.Thread(AddressOf CheckPubmedForUpdate)
                t.Start()
                Msg.Text = "Checking Free PDF.."
            Else
                If t.IsAlive Then
                    Msg.Text = "Already checking"
                Else
                    Try
                        t.Abort()
                        t = Nothing
                        t = New Threading.Thread(AddressOf CheckPubmedForUpdate)
                        t.Start()
                    Catch ex As Exception
                        MyLog("Error...StartCheckingPDF-ex2")
                    End Try
                End If
            End If
        Catch ex As Exception
            MyLog("Error...StartCheckingPDF")
        End Try
    End Sub

    ''' <summary>
    ''' Aborts the update thread if it is still running and clears t in either case, so the next
    ''' StartUpdatingRefs creates a new thread.
    ''' </summary>
    Public Sub StopUpdatingRefs()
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
    ''' Called from the worker through Invoke after all highlighted entries have been processed, so
    ''' the icon and message change on the pane's thread.
    ''' </summary>
    Public Sub CompleteCheckingUpdate()
        Try
            IconsOn(1)
            Msg.Text = "Completed Updating"

        Catch ex As Exception
            MyLog("Error...CompleteCheckingUpdate")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The delegates stored here let the worker call back into the pane
    ''' through Invoke; the right-clicked item is highlighted first so it is refreshed along with
    ''' the ticked ones.
    ''' </summary>
    Public Sub CheckPubmedForUpdate()

        Try
            ooCompleteCheckingUpdate = AddressOf CompleteCheckingUpdate
            ooMyLog = AddressOf MyLog
            ooCLBSetProperty = AddressOf CLBSetProperty
            ooImportListThreadEnd = AddressOf ImportListThreadEnd

            ' The list is changed on its own thread.
            Me.Invoke(ooCLBSetProperty, nItemRightClick, pHighlight, cHighlight)

            Try

                ' The worker loops over copies of the list items and sDB, so changes on the UI
                ' thread do not move the items under the loop; item N must still match sDB entry
                ' N. The copies are made on the pane's thread, which owns the list.
                Dim pubcheck_clb As New CustomCheckedListBox
                Dim sMergedDB2 As New ArrayList
                Me.Invoke(New MethodInvoker(Sub()
                                                For Each obj As Object In clbDatabase.Items
                                                    pubcheck_clb.Items.Add(obj)
                                                Next
                                                For Each obj As Object In sDB
                                                    sMergedDB2.Add(obj)
                                                Next
                                            End Sub))
                Dim nID As Integer
                Dim sPMID As String

                ' Only highlighted entries with a PMID value are fetched. Each record goes to
                ' ImportListThreadEnd on the pane's thread before the next fetch, since Invoke
                ' waits for the call to finish. The PMID passed with it is the value OneCriteria
                ' leaves in sPMID after parsing.
                For nID = 0 To pubcheck_clb.Items.Count - 1
                    sPMID = Regex.Match(CStr(sMergedDB2(nID)), "<PMID>(.*)</PMID>").Groups(1).Value
                    If sPMID <> "" Then
                        If pubcheck_clb.GetProperty(nID, pHighlight) = cHighlight Then 'only check ticked items
                            Dim sRes As String = OneCriteria(sPMID)
                            Me.Invoke(ooImportListThreadEnd, New Object() {sRes, sPMID})
                        End If
                    End If
                Next
                Me.Invoke(ooCompleteCheckingUpdate)
            Catch ex As Exception
                MyLog("Error...CheckPubmedForUpdate")
            End Try
        Catch ex As Exception
            ' The outer handler logs through Invoke, while the inner one calls MyLog directly on
            ' the worker thread.
            Me.Invoke(ooMyLog, New Object() {"Error...CheckPubmedForUpdate"})
        End Try

    End Sub

    ''' <summary>
    ''' Downloads the MEDLINE text report for one PMID and turns it into a MedCite string through
    ''' AddRefOneCriteria, or returns an empty string when the request or parsing fails. sPMID is
    ''' ByRef and is rewritten from the record's PMID line, so the caller sees the parsed value
    ''' afterwards.
    ''' </summary>
    Public Function OneCriteria(ByRef sPMID As String) As String

        Dim sTA As String
        Dim sJT As String
        Dim sAUs_, sAU_ As String
        Dim nAU As Integer
        Dim sAUs() As String
        Dim sAU1, sYR As String
        Dim sPG, sVO As String
        Dim sAbstract, sPST As String
        Dim sHead As String
        Dim sLine() As String
        Dim sL As String
        Dim sFLD As String
        Dim sSO As String
        Dim sAU_FAU As String
        Dim sFAU As String
        Dim sTI1 As String
        Dim sTI_Pubmed As String
        Dim sTerm As String

        Try

            sTerm = sPMID & "[PMID]"

            OneCriteria = ""
            sTI_Pubmed = ""

            Dim sUrl As String
            sUrl = "http://www.ncbi.nlm.nih.gov/pubmed?term=" & sTerm & "&report=medline&format=text&dispmax=1" & _
                        "&email=" & Globals.ThisAddIn.UniqueID


            Dim sMsg As String
            Dim myWebRequest As System.Net.WebRequest
            Dim myWebResponse As System.Net.WebResponse
            Dim myStreamReader As IO.StreamReader

            Try


                myWebRequest = System.Net.WebRequest.Create(sUrl)
                ' WebTimeOut is read as seconds; a setting of 2.5 gives 2500 ms.
                myWebRequest.Timeout = CInt(Int(Val(My.Settings.WebTimeOut) * 1000))
                myWebResponse = myWebRequest.GetResponse
                ' After the response arrives, LoopTillPubmedGreen runs; then the pane's timer is
                ' restarted, the call time stored and bPubmedGreen cleared before the body is
                ' read.
                LoopTillPubmedGreen()
                ' This runs on the update thread; the pane's timer is started on the pane's thread.
                Invoke(New MethodInvoker(AddressOf TimerPubmed3perS.Start))
                timeLastPubmedCall = Now

                myStreamReader = New IO.StreamReader(myWebResponse.GetResponseStream)
                bPubmedGreen = False
                sMsg = myStreamReader.ReadToEnd    'download the html source of the report

            Catch
                MsgBox("Prolem retreiving pubmed")
                OneCriteria = ""
                GoTo getout
            Finally
                ' The response is closed on every path, including the jump out of the Catch.
                If myWebResponse IsNot Nothing Then myWebResponse.Close()
            End Try

            ' MEDLINE continuation lines begin with six spaces; joining them to the line before
            ' keeps each field value on a single line for the tag match below.
            sMsg = Regex.Replace(sMsg, "\n      ", " ")

            ' Only the text inside the pre block is kept; Singleline lets the match span lines.
            sMsg = Regex.Match(sMsg, "<pre>(.*)</pre>", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value

            sLine = Regex.Split(sMsg, vbLf)
            sAU1 = ""
            ' Authors fill indices 1 to 49; index 0 stays empty, which tells AddRefOneCriteria to
            ' start at 1.
            ReDim sAUs(50)
            sAUs_ = ""
            nAU = 0
            sSO = ""
            sPST = ""
            sVO = ""
            sPG = ""
            sJT = ""
            sTA = ""
            sTI1 = ""
            sAU_FAU = ""
            sTI_Pubmed = ""
            sAbstract = ""
            sYR = ""
            sHead = ""
            ' The record's own PMID line sets it again, so a blank line before any record adds none.
            sPMID = ""

            For Each sL In sLine
                ' The tag is the leading word of the line, such as PMID from "PMID- 123" or TI
                ' from "TI  - ..."; a blank line gives an empty tag.
                sFLD = Regex.Match(sL, "(^\w+)").Groups(1).Value
                Select Case sFLD

                    Case ""
                        ' A blank line after the PMID has been read ends the record. Fields are
                        ' not reset, so a later blank line rebuilds the same result and the last
                        ' build is returned.
                        If sPMID <> "" Then
                            OneCriteria = Me.AddRefOneCriteria(sAU1, sYR, sAUs, nAU, sTI_Pubmed, sTA, sVO, sPG, sPMID, sAbstract, sPST, -2)
                        End If

                    Case "DP"
                        ' Keeps only the leading digits, so "2010 Mar 5" gives 2010.
                        sYR = Regex.Match(sL, "^DP  - (\d+)").Groups(1).Value
                    Case "FAU"
                        ' At most 49 authors are stored; further FAU lines are only noted in
                        ' sMyLog.
                        If nAU < 49 Then
                            sFAU = Regex.Match(sL, "^FAU - (.*)").Groups(1).Value
                            sAU_ = Regex.Match(sFAU, "(.*),").Groups(1).Value


                            nAU = nAU + 1
                            sAUs(nAU) = sFAU
                            If sAU1 = "" Then
                                sAU1 = sFAU
                                sAUs_ = sAU1
                                sAU_FAU = Regex.Replace(sAU_, " ", "")
                            Else
                                sAUs_ = sAUs_ & ", " & sFAU
                            End If
                        Else
                            sMyLog = "too many authors : " & sPMID
                        End If
                    Case "VI"
                        sVO = Regex.Match(sL, "^VI  - (.*)").Groups(1).Value
                    Case "PG"
                        sPG = Regex.Match(sL, "^PG  - (.*)").Groups(1).Value
                    Case "TA"
                        sTA = Regex.Match(sL, "^TA  - (.*)").Groups(1).Value
                    Case "JT"
                        sJT = Regex.Match(sL, "^JT  - (.*)").Groups(1).Value
                    Case "SO"
                        sSO = Regex.Match(sL, "^SO  - (.*)").Groups(1).Value
                    Case "TI"
                        sTI_Pubmed = Regex.Match(sL, "^TI  - (.*)").Groups(1).Value
                        HTML2Txt(sTI_Pubmed)

                        ' A title with no lowercase letters keeps its first character and
                        ' lowercases the rest, so "GENE THERAPY." becomes "Gene therapy.".
                        If Regex.IsMatch(sTI_Pubmed, "[a-z]") = False Then
                            sTI_Pubmed = Mid(sTI_Pubmed, 1, 1) & Mid(sTI_Pubmed, 2, Len(sTI_Pubmed) - 1).ToLower()
                        End If

                        sTI1 = Regex.Match(sTI_Pubmed, "(.*?)\.?\z").Groups(1).Value
                    Case "PST"
                        sPST = Regex.Match(sL, "^PST - (.*)").Groups(1).Value
                    Case "PMID"
                        ' Only the digits are kept, and this is the value the caller gets back
                        ' through the ByRef parameter.
                        sPMID = Regex.Match(sL, "^PMID- (\d+)").Groups(1).Value
                    Case "AB"
                        sAbstract = Regex.Match(sL, "^AB  - (.*)").Groups(1).Value
                        HTML2Txt(sAbstract)
                End Select

            Next

        Catch ex As Exception
            sMyLog = "OneCriteria"
            OneCriteria = ""
        End Try
getout:
    End Function


    ''' <summary>
    ''' Normalises the first author and the author list and assembles the MedCite string from the
    ''' given parts. Arguments are ByRef, so the caller's sAU1 and sAUs elements are rewritten in
    ''' place. The caller's sVO and sPG also change for ahead-of-print records.
    ''' </summary>
    Public Function AddRefOneCriteria(ByRef sAU1 As String, ByRef sYR As String, ByRef sAUs() As String, ByRef nAU As Integer, _
                            Optional ByRef sTI As String = "", _
                            Optional ByRef sJN As String = "", _
                            Optional ByRef sVO As String = "", _
                            Optional ByRef sPG As String = "", _
                            Optional ByRef sPMID As String = "", _
                            Optional ByRef sAbstract As String = "", _
                            Optional ByRef sPST As String = "", Optional ByRef nIndex As Integer = -2, _
                            Optional ByRef sNotes As String = "", Optional ByRef sHead As String = "", _
                            Optional ByVal bForceUpdate As Boolean = False) As String
        Dim oWorkingDoc As Microsoft.Office.Interop.Word.Document
        Dim oWordApp As Microsoft.Office.Interop.Word.Application
        Dim nAU_Dup As Integer
        Dim nCnt As Integer

        Try

            oWordApp = Globals.ThisAddIn.Application
            oWorkingDoc = oWordApp.ActiveDocument

            If sAU1 = "" Then
                sAU1 = "NoAuthors"
            End If


            ' Keeps the text before the first space, dropping a comma before it: "Smith, John"
            ' gives Smith.
            If Regex.IsMatch(sAU1, " ") = True Then
                sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value
            End If

            'clean AUs

            Dim sAUs_ As String
            Dim sAU_ As String
            Dim sAU_FN As String
            Dim sAU_LN As String
            sAU_FN = ""
            sAU_LN = ""
            sAU_ = ""
            nAU_Dup = 1
            'refreshes author array so capitals
            If sAUs(0) <> "" Then
                nAU_Dup = 0
            End If

            For nCnt = nAU_Dup To nAU

                ' With a comma, "Smith, John Adam" gives surname Smith and given names "John
                ' Adam". The first replace keeps the capitals ("J A") and the second adds dots
                ' ("J. A. "). After RTrim the entry is "Smith, J. A.".
                If Regex.IsMatch(sAUs(nCnt), ",") = True Then
                    sAU_ = Regex.Match(sAUs(nCnt), "(.*?),").Groups(1).Value
                    sAU_FN = Regex.Match(sAUs(nCnt), ", ?(.*)").Groups(1).Value
                    sAU_FN = Regex.Replace(sAU_FN, "([A-Z])[a-z]*", "$1")
                    sAU_FN = Regex.Replace(sAU_FN, "([A-Z])\.? ?", "$1. ")
                Else
                    ' Without a comma, the text before the first space is the surname and the rest
                    ' are initials, so "Smith JA" becomes "Smith, J. A.".
                    sAU_ = Regex.Match(sAUs(nCnt), "(.*?),? ").Groups(1).Value
                    sAU_FN = Regex.Match(sAUs(nCnt), ".*? (.*)").Groups(1).Value
                    sAU_FN = Regex.Replace(sAU_FN, "([A-Z])\.? ?", "$1. ")
                End If


                HTML2Txt(sAU_)
                sAUs(nCnt) = sAU_ & ", " & RTrim(sAU_FN)
            Next

            sAUs_ = ""
            For nCnt = nAU_Dup To nAU
                sAUs_ = sAUs_ & "<AU>" & sAUs(nCnt) & "</AU>"
            Next

            ' For ahead-of-print records, volume and pages are replaced with In Press and Online.
            If sPST = "aheadofprint" Then
                sVO = "In Press"
                sPG = "Online"
            End If

            Return "<MedCite><AU1>" & sAU1 & _
            "</AU1><YR>" & sYR & _
            "</YR><AUS>" & sAUs_ & _
            "</AUS><TI>" & sTI & _
            "</TI><JN>" & sJN & _
            "</JN><PG>" & sPG & _
            "</PG><PMID>" & sPMID & _
            "</PMID><VO>" & sVO & _
            "</VO><Notes>" & sNotes & _
            "</Notes><Head>" & sHead & _
            "</Head></MedCite>"

        Catch ex As Exception
            sMyLog = "error..AddRef"
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Clears every item that is not highlighted, which removes any earlier merge mark. Then it
    ''' marks the right-clicked item with cToMergeColor as the source that MergeWithSelection looks
    ''' for.
    ''' </summary>
    Private Sub SelectToMergeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectToMergeToolStripMenuItem.Click
        Dim nItem As Integer
        Try
            'clear previous selection to merge
            For nItem = 0 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(nItem, pHighlight) <> cHighlight Then
                    clbDatabase.SetProperty(nItem, pHighlight, 0)
                End If
            Next
            clbDatabase.SetProperty(nItemRightClick, pHighlight, cToMergeColor)
            bItemSelectedToMerge = True
        Catch ex As Exception
            MyLog("Error...SelectToMergeToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub MergeWithSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MergeWithSelectionToolStripMenuItem.Click
        Dim nItem As Integer
        Try
            For nItem = 0 To clbDatabase.Items.Count - 1
                ' The first item marked 6 is cleared and then merged into the right-clicked item.
                If clbDatabase.GetProperty(nItem, pHighlight) = cToMergeColor Then
                    clbDatabase.SetProperty(nItem, pHighlight, 0)
                    Me.MergeReference(nItem, nItemRightClick, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                    Exit For
                End If
            Next
            ' The flag is cleared even when no marked item was found.
            bItemSelectedToMerge = False
        Catch ex As Exception
            MyLog("Error...MergeWithSelectionToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub FindThisReferenceInDocumentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindThisReferenceInDocumentToolStripMenuItem.Click
        HighlightInDoc(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub

    ''' <summary>
    ''' Clears highlighting on every field. Then, for each highlighted list entry, it highlights in
    ''' yellow each field whose code holds a MedCite with the same year, first author and title;
    ''' authors are compared up to their last comma.
    ''' </summary>
    Public Sub HighlightInDoc(ByVal _bTrackRev As Boolean)
        Dim myDoc As Microsoft.Office.Interop.Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        Dim myField As Microsoft.Office.Interop.Word.Field
        Dim nID As Integer
        Dim sMedCite As String
        Dim sCitation(), Code As String
        Dim sAU1, sTI, sYR, sAU1_Ref, sTI_Ref, sYR_Ref As String
        ' The passed value is replaced by the document's own setting. Tracking is switched off so
        ' highlight changes are not recorded as revisions, and the Finally block restores it.
        _bTrackRev = myDoc.TrackRevisions
        myDoc.TrackRevisions = False

        Try

            For Each myField In myDoc.Fields
                myField.Result.HighlightColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdNoHighlight
            Next

            ' The selected item is marked so it is searched for even when nothing else is
            ' highlighted.
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, pHighlight, cHighlight)


            For nID = 0 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(nID, pHighlight) = cHighlight Then
                    If nID < 0 Then
                        Exit Sub
                    End If
                    sMedCite = sDB.Item(nID)
                    sAU1 = Regex.Match(sMedCite, "<AU1>(.*)</AU1>").Groups(1).Value
                    ' Cut at its last comma, as each citation's first author is below.
                    sAU1 = Regex.Replace(sAU1, "(.*),.*", "$1")
                    sTI = Regex.Match(sMedCite, "<TI>(.*)</TI>").Groups(1).Value
                    sYR = Regex.Match(sMedCite, "<YR>(.*)</YR>").Groups(1).Value

                    For Each myField In myDoc.Fields
                        If Not IsNothing(myField.Code.Text) Then
                            Code = myField.Code.Text
                            ' FS.CITE is used as a regex, so its dot matches any character.
                            If Regex.IsMatch(Code, "FS.CITE") Then
                                If Regex.IsMatch(Code, "<MedCite") = True Then
                                    Code = Regex.Match(Code, "(<MedCite.*)").Groups(1).Value
                                    ' Splitting on <MedCite drops the tag, so it is added back to
                                    ' each piece before its fields are read.
                                    sCitation = Regex.Split(Code, "<MedCite")
                                    For Each sMedCite In sCitation
                                        If sMedCite <> "" Then
                                            sMedCite = "<MedCite" & sMedCite
                                            sAU1_Ref = Regex.Match(sMedCite, "<AU1>(.*)</AU1>").Groups(1).Value
                                            If Regex.IsMatch(sAU1_Ref, ",") Then
                                                sAU1_Ref = Regex.Match(sAU1_Ref, "(.*),").Groups(1).Value
                                            End If
                                            sYR_Ref = Regex.Match(sMedCite, "<YR>(.*)</YR>").Groups(1).Value
                                            sTI_Ref = Regex.Match(sMedCite, "<TI>(.*)</TI>").Groups(1).Value
                                            If sYR_Ref = sYR And sAU1_Ref = sAU1 And sTI_Ref = sTI Then

                                                myField.Result.HighlightColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdYellow

                                                ' One match highlights the whole field, so the
                                                ' field's remaining citations are skipped and the
                                                ' search goes on with the next field.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If

                    Next

                End If
            Next

        Catch ex As Exception
            MyLog("Error...HighlightInDoc")
        Finally
            myDoc.TrackRevisions = _bTrackRev
        End Try

    End Sub

    Private Sub ListOnlyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListOnlyToolStripMenuItem.Click
        RemoveAllHighlightInList()
    End Sub

    Private Sub DocumentOnlyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DocumentOnlyToolStripMenuItem.Click
        ' Passes the document's current revision-tracking setting to RemoveAllHighlightInDoc.
        RemoveAllHighlightInDoc(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub

End Class
