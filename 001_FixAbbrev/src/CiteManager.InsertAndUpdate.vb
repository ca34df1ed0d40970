' Inserts citation fields into the active Word document from the highlighted entries of the pane's
' reference list, refreshes chosen entries from PubMed on a background thread, merges entries, and
' highlights or clears the matching citations. CheckPubmedForUpdate runs on the thread held in t
' and copies the list and sDB through Me.Invoke. For each highlighted item it calls OneCriteria,
' which parses the MEDLINE-tagged text and builds a MedCite string with AddRefOneCriteria, then
' hands the result back to the pane through ImportListThreadEnd. Insertion, update, merge and find
' all read the list's pHighlight property as their shared selection state. The document methods
' switch track revisions off while they recolour fields and restore it afterwards.
Option Strict Off
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports System.Reflection
Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds a single field from every highlighted list entry. Its code is " ADDIN FS.CITE
    ''' &lt;FSCite&gt;", then each entry's sDB string, then "&lt;/FSCite&gt;". When
    ''' bUpdateWhenInsertingRef is False, the field shows a bracketed label made from each item's
    ''' text. Otherwise the result starts empty and UpdateDocAndList fills it in.
    ''' </summary>
    Public Sub InsertInDoc()
        Try
            Dim newfield As Field
            Dim sField As String
            Dim nValidRef As Integer
            sField = " ADDIN FS.CITE <FSCite>"
            Dim sAllR As String
            Dim sR As String
            sAllR = ""
            nValidRef = 0
            With Globals.ThisAddIn.Application.Selection
                ' The selected item is highlighted first, so it is included together with any
                ' items the user had already highlighted.
                clbDatabase.SetProperty(clbDatabase.SelectedIndex, pHighlight, cHighlight)
                Dim i As Integer
                For i = 0 To clbDatabase.Items.Count - 1
                    If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then
                        sField = sField & sDB(i)
                        If bUpdateWhenInsertingRef = False Then
                            nValidRef = nValidRef + 1
                            Dim sAllT As String
                            sAllT = clbDatabase.GetText(i)
                            sR = ""
                            ' Example: item text "12-Smith 2001" gives "12", and
                            ' "<Smith2001>-Title" gives "Smith2001". Two items numbered 3 and 7
                            ' make the label "[3,7]". Text matching neither pattern adds an empty
                            ' piece.
                            If System.Text.RegularExpressions.Regex.IsMatch(sAllT, "^\d+-") Then
                                sR = Regex.Match(sAllT, "^(\d+)-").Groups(1).Value
                            ElseIf System.Text.RegularExpressions.Regex.IsMatch(sAllT, "^<.+>-") Then
                                sR = Regex.Match(sAllT, "^<(.+)>-").Groups(1).Value
                            End If
                            If sAllR = "" Then
                                sAllR = sR
                            Else
                                sAllR = sAllR & "," & sR
                            End If
                        End If
                    End If
                Next
                sField = sField & "</FSCite>"
                ' The field is created at the selection, and its code text is then replaced with
                ' sField below.
                newfield = .Fields.Add(.Range, WdFieldType.wdFieldIncludeText)
                If bUpdateWhenInsertingRef = True Then
                    newfield.Result.Text = ""
                Else
                    ' If no item produced a label, the count of items is used instead: two
                    ' highlighted items without a prefix give "[2r]".
                    If sAllR = "" Then sAllR = Format(nValidRef, "") & "r"
                    newfield.Result.Text = "[" & sAllR & "]"
                End If
                newfield.Code.Text = sField
                ' Codes are hidden so the user sees the bracketed result rather than the FS.CITE
                ' code.
                newfield.ShowCodes = False
            End With
            If bUpdateWhenInsertingRef = True Then
                UpdateDocAndList(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
            End If
            ' Highlights are cleared so the next insertion starts from the new selection only.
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
    ''' Only one update thread is kept, in the shared field t. With no thread, one is started. A
    ''' live thread is left running and reported. A finished thread is replaced with a fresh one.
    ''' </summary>
    Public Sub StartUpdatingRefs()
        Try
            If IsNothing(t) = True Then
                t = New System.Threading.Thread(AddressOf CheckPubmedForUpdate)
                t.Start()
                Msg.Text = "Checking Free PDF.."
            ElseIf t.IsAlive = True Then
                Msg.Text = "Already checking"
            Else
                Try
                    t.Abort()
                    t = Nothing
                    t = New System.Threading.Thread(AddressOf CheckPubmedForUpdate)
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
    ''' Aborts a running update and clears t in both branches, so StartUpdatingRefs will create a
    ''' new thread next time.
    ''' </summary>
    Public Sub StopUpdatingRefs()
        Try
            If IsNothing(t) = False Then
                If t.IsAlive = True Then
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
    ''' Reached on the pane's thread through Me.Invoke once the update loop finishes.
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
    ''' Body of the update thread. The delegates are built first so pane methods can be marshalled
    ''' with Me.Invoke. The loop then works only on copies, so it reads highlight state and sDB
    ''' without touching the live control from this thread.
    ''' </summary>
    Sub CheckPubmedForUpdate()
        Try


            ooCompleteCheckingUpdate = New oCompleteCheckingUpdate(AddressOf CompleteCheckingUpdate)
            ooMyLog = New oMyLog(AddressOf MyLog)
            ooCLBSetProperty = New oCLBSetProperty(AddressOf CLBSetProperty)
            ooImportListThreadEnd = New oImportListThreadEnd(AddressOf ImportListThreadEnd)
            ' The right-clicked item gets a 7, so it is among the items refreshed; the list is
            ' changed on its own thread.
            Me.Invoke(ooCLBSetProperty, nItemRightClick, pHighlight, cHighlight)
            Try

                Dim clbOneRef As New CustomCheckedListBox
                Dim sDB2 As New ArrayList
                ' The copies are made on the pane's thread, which owns the list.
                Me.Invoke(New MethodInvoker(Sub()
                                                For Each itm In clbDatabase.Items
                                                    clbOneRef.Items.Add(itm)
                                                Next
                                                For Each itm In sDB
                                                    sDB2.Add(itm)
                                                Next
                                            End Sub))

                ' sDB2(i) is read for each list index, so sDB must hold an entry for every list
                ' item, in the same order.
                For i = 0 To clbOneRef.Items.Count - 1
                    Dim sPMID As String

                    ' "<PMID>123</PMID>" gives "123". An entry with no PMID tag gives "" and is
                    ' left untouched.
                    sPMID = Regex.Match(sDB2(i), "<PMID>(.*)</PMID>").Groups(1).Value
                    If sPMID <> "" Then


                        If clbOneRef.GetProperty(i, pHighlight) = cHighlight Then

                            ' The rebuilt record replaces the copy. If the fetch fails,
                            ' OneCriteria's empty result is passed on as it is.
                            sDB2(i) = OneCriteria(sPMID)
                            Me.Invoke(ooImportListThreadEnd, sDB2(i), sPMID)
                        End If

                    End If
                Next
                ' Called once after the loop, even when no item was highlighted.
                Me.Invoke(ooCompleteCheckingUpdate)
            Catch ex As Exception
                MyLog("Error...CheckPubmedForUpdate")
            End Try
        Catch ex As Exception
            Me.Invoke(ooMyLog, "Error...CheckPubmedForUpdate")
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the MEDLINE text record for one PMID and parses it line by line, dispatching on the
    ''' leading tag. It returns the MedCite string from AddRefOneCriteria, or "" on any failure.
    ''' sPMID is ByRef and is overwritten with the PMID read from the record, so the caller's
    ''' variable changes.
    ''' </summary>
    Function OneCriteria(ByRef sPMID As String) As String
        OneCriteria = ""
        Try

            Dim sChop As String

            Dim StreamReader As System.IO.StreamReader
            Dim WebRequestObject As System.Net.WebRequest
            Dim WebResponseObject As System.Net.WebResponse

            Dim w As String
            Dim sPage As String

            Dim s As String
            Dim sT As String, sTA As String
            Dim sU As String, u() As String
            Dim sTitle As String, sYear As String, sV As String, sP As String, sTA2 As String
            Dim sAbstract As String
            Dim cont As String
            Dim sPST As String
            Dim sNotes As String
            Dim sAU As String, sAU2 As String


            w = sPMID & "[PMID]"
            ' UniqueID is sent as the email query parameter of the request.
            sPage = "http://www.ncbi.nlm.nih.gov/pubmed?term=" & w & "&report=medline&format=text&dispmax=1&email=" & Globals.ThisAddIn.UniqueID


            Try
                WebRequestObject = System.Net.WebRequest.Create(sPage)
                ' The setting is in seconds: "10" gives 10000 ms, and "2.5" gives 2500.
                WebRequestObject.Timeout = Int(Val(My.Settings.WebTimeOut) * 1000)
                WebResponseObject = WebRequestObject.GetResponse
                ' The pacing state is updated around each request: the code waits in
                ' LoopTillPubmedGreen, restarts TimerPubmed3perS on the pane's thread, stores the
                ' call time and clears bPubmedGreen.
                LoopTillPubmedGreen()
                Me.Invoke(New MethodInvoker(AddressOf TimerPubmed3perS.Start)) ' on the pane's thread, from the update thread
                timeLastPubmedCall = Now()
                StreamReader = New System.IO.StreamReader(WebResponseObject.GetResponseStream)

                bPubmedGreen = False
                cont = StreamReader.ReadToEnd()
            Catch
                ' A failure in the request or the read shows a message box and returns an empty
                ' string.
                MsgBox("Prolem retreiving pubmed")
                OneCriteria = ""
                Exit Function
            End Try
            ' MEDLINE continuation lines start with six spaces. Replacing a newline plus those
            ' spaces with one space joins a wrapped field, so a two-line title is read whole by
            ' the TI case.
            cont = System.Text.RegularExpressions.Regex.Replace(cont, "\n      ", " ")

            ' Keeps the text from the first <pre> to the last </pre>. If no such block exists,
            ' cont becomes "" and nothing is parsed.
            cont = Regex.Match(cont, "<pre>(.*)</pre>", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value
            u = System.Text.RegularExpressions.Regex.Split(cont, "\n") ' text in html is split into paragraphs 


            Dim sAuthorOftheFirstReference As String
            ' Authors are stored from index 1 and slot 0 stays empty. That is why
            ' AddRefOneCriteria starts at 1 when slot 0 is blank.
            Dim iAu As Integer, saAu(50) As String
            Dim sAllAu As String
            Dim sLook As String


            sAuthorOftheFirstReference = ""
            sAllAu = ""
            iAu = 0
            sT = "" ' summary
            sTA = ""
            sTA2 = ""
            sV = ""
            sP = ""
            sTitle = ""
            sYear = ""
            sChop = ""
            sU = ""
            sNotes = ""
            sAbstract = ""
            sPST = ""
            ' The record's own PMID line sets it again, so a blank line before any record adds none.
            sPMID = ""

            For Each s In u

                ' "FAU - Smith, John" gives "FAU". A blank line, or one starting with a space,
                ' gives "". Tags with no Case here, such as "AU", are ignored.
                sLook = Regex.Match(s, "(^\w+)").Groups(1).Value

                Select Case sLook
                    Case ""

                        If sPMID <> "" Then
                            ' Runs at each blank line once a PMID is known. Only the return value
                            ' of the last such call is kept.
                            OneCriteria = AddRefOneCriteria(sAuthorOftheFirstReference, sYear, saAu, iAu, sTitle, sTA, sV, sP, sPMID, sAbstract, sPST)
                        End If


                    Case "DP" '0.7.09 year now stated as DP instead of YR
                        ' Only the leading digits are taken: "DP  - 2009 Mar" gives "2009".
                        sYear = Regex.Match(s, "^DP  - (\d+)").Groups(1).Value
                    Case "FAU"

                        ' The cap allows 49 authors, in slots 1 to 49. Later FAU lines only set
                        ' sMyLog.
                        If iAu < 49 Then
                            ' "FAU - Smith, John A" stores "Smith, John A". The first author is
                            ' also kept apart for the AU1 tag.
                            sAU = Regex.Match(s, "^FAU - (.*)").Groups(1).Value
                            sAU2 = Regex.Match(sAU, "(.*),").Groups(1).Value

                            iAu = iAu + 1 ' 1 for whatever reason
                            saAu(iAu) = sAU


                            If sAuthorOftheFirstReference = "" Then
                                sAuthorOftheFirstReference = sAU
                                sAllAu = sAuthorOftheFirstReference

                                sU = Regex.Replace(sAU2, " ", "")
                            Else
                                sAllAu = sAllAu & ", " & sAU

                            End If

                        Else

                            sMyLog = "too many authors : " & sPMID

                        End If

                    Case "VI"
                        sV = Regex.Match(s, "^VI  - (.*)").Groups(1).Value
                    Case "PG"
                        sP = Regex.Match(s, "^PG  - (.*)").Groups(1).Value

                    Case "TA"
                        sTA = Regex.Match(s, "^TA  - (.*)").Groups(1).Value
                    Case "JT"
                        sTA2 = Regex.Match(s, "^JT  - (.*)").Groups(1).Value
                    Case "SO" 'http://www.ncbi.nlm.nih.gov/pubmed?term=20935223[uid]&report=medline
                        sT = Regex.Match(s, "^SO  - (.*)").Groups(1).Value

                    Case "TI"
                        sTitle = Regex.Match(s, "^TI  - (.*)").Groups(1).Value
                        HTML2Txt(sTitle)
                        ' An all-caps title is turned into sentence case: "GENE THERAPY" becomes
                        ' "Gene therapy".
                        If Regex.IsMatch(sTitle, "[a-z]") = False Then
                            sTitle = Mid(sTitle, 1, 1) & Mid(sTitle, 2, Len(sTitle) - 1).ToLower()
                        End If

                        sChop = Regex.Match(sTitle, "(.*?)\.?\z").Groups(1).Value

                    Case "PST"
                        ' The publication status is passed on so AddRefOneCriteria can mark
                        ' ahead-of-print records.
                        sPST = Regex.Match(s, "^PST - (.*)").Groups(1).Value

                    Case "PMID" 'PMID- 12170798
                        sPMID = Regex.Match(s, "^PMID- (\d+)").Groups(1).Value

                    Case "AB"
                        sAbstract = Regex.Match(s, "^AB  - (.*)").Groups(1).Value
                        HTML2Txt(sAbstract)


                End Select


            Next


        Catch ex As Exception
            ' Errors are recorded only in sMyLog, and the caller receives an empty string.
            sMyLog = "OneCriteria"
            OneCriteria = ""
        End Try


    End Function
    ''' <summary>
    ''' Normalizes the first author and the author list, then builds one MedCite string with its
    ''' tags in a fixed order. sAU1 and the entries of sAUs are changed in place, so the caller sees
    ''' the formatted values.
    ''' </summary>
    Function AddRefOneCriteria(ByRef sAU1 As String, ByRef sYR As String, ByRef sAUs() As String, ByRef nAU As Integer, Optional ByRef sTI As String = "", Optional ByRef sJN As String = "", Optional ByRef sVO As String = "", Optional ByRef sPG As String = "", Optional ByRef sPMID As String = "", Optional ByRef sAbstract As String = "", Optional ByRef sPST As String = "", Optional ByRef nIndex As Integer = -2, Optional ByRef sNotes As String = "", Optional ByRef sHead As String = "", Optional ByVal bForceUpdate As Boolean = False) As String
        Try

            Dim Doc1 As Microsoft.Office.Interop.Word.Document
            Dim AppWord As Microsoft.Office.Interop.Word.Application

            AppWord = Globals.ThisAddIn.Application
            Doc1 = AppWord.ActiveDocument


            Dim AN As String


            Dim k As Integer, ik As Integer


            Dim j As Integer
            Dim sLastN As String
            Dim k0 As String, firstN As String

            sLastN = ""
            k0 = ""
            firstN = ""

            ' An empty first author becomes "NoAuthors". A name containing a space keeps only the
            ' text before the first space, minus any comma: "Smith, John" gives "Smith".
            If sAU1 = "" Then sAU1 = "NoAuthors"
            If System.Text.RegularExpressions.Regex.IsMatch(sAU1, " ") Then sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value


            ' The loop starts at 1 when slot 0 is empty, as OneCriteria leaves it, and at 0
            ' otherwise.
            j = 1
            If sAUs(0) <> "" Then j = 0
            For k = j To nAU

                ' Comma form: "Smith, John Andrew" gives last name "Smith" and initials "John
                ' Andrew", then "J A", then "J. A. ". After RTrim the entry is "Smith, J. A.".
                If System.Text.RegularExpressions.Regex.IsMatch(sAUs(k), ",") Then
                    sLastN = Regex.Match(sAUs(k), "(.*?),").Groups(1).Value
                    k0 = Regex.Match(sAUs(k), ", ?(.*)").Groups(1).Value
                    k0 = System.Text.RegularExpressions.Regex.Replace(k0, "([A-Z])[a-z]*", "$1")
                    k0 = System.Text.RegularExpressions.Regex.Replace(k0, "([A-Z])\.? ?", "$1. ")
                Else
                    'if there's no comma then taking everything except last initial. 
                    '0.5.96 fix last and initial inverted
                    sLastN = Regex.Match(sAUs(k), "(.*?),? ").Groups(1).Value
                    ' Form without a comma: "Smith JA" splits at the first space into "Smith" and
                    ' "JA", and the result is again "Smith, J. A.".
                    k0 = Regex.Match(sAUs(k), ".*? (.*)").Groups(1).Value
                    k0 = System.Text.RegularExpressions.Regex.Replace(k0, "([A-Z])\.? ?", "$1. ")

                End If


                HTML2Txt(sLastN)
                sAUs(k) = sLastN & ", " & RTrim(k0)
            Next
            ' Each formatted name is wrapped as <AU>name</AU>, in list order.
            AN = ""
            For ik = j To nAU
                AN = AN & "<AU>" & sAUs(ik) & "</AU>"
            Next

            ' Ahead-of-print records get fixed volume and page text in place of the fetched
            ' values.
            If sPST = "aheadofprint" Then
                sVO = "In Press"
                sPG = "Online"
            End If

            ' Empty values still produce empty tag pairs. Readers such as HighlightInDoc locate
            ' values by these tag names.
            AddRefOneCriteria = "<MedCite>" & "<AU1>" & sAU1 & "</AU1>" & _
             "<YR>" & sYR & "</YR>" & _
             "<AUS>" & AN & "</AUS>" & _
             "<TI>" & sTI & "</TI>" & _
             "<JN>" & sJN & "</JN>" & _
             "<PG>" & sPG & "</PG>" & _
             "<PMID>" & sPMID & "</PMID>" & _
             "<VO>" & sVO & "</VO>" & _
             "<Notes>" & sNotes & "</Notes>" & _
             "<Head>" & sHead & "</Head>" & _
             "</MedCite>"

        Catch ex As Exception

            ' Any error yields an empty string and is recorded in sMyLog.
            sMyLog = "error..AddRef"
            AddRefOneCriteria = ""
        End Try
    End Function

    ''' <summary>
    ''' Marks the right-clicked item as the merge source. Items that are not highlighted are reset
    ''' to 0, which clears any earlier merge mark while keeping highlighted items.
    ''' </summary>
    Private Sub SelectToMergeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectToMergeToolStripMenuItem.Click
        Try

            For i = 0 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(i, pHighlight) <> cHighlight Then clbDatabase.SetProperty(i, pHighlight, 0)
            Next
            clbDatabase.SetProperty(nItemRightClick, pHighlight, cToMergeColor)
            bItemSelectedToMerge = True

        Catch ex As Exception
            MyLog("Error...SelectToMergeToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Merges the first item carrying the merge mark with the right-clicked item, after clearing
    ''' its mark. The merge flag is reset even when no marked item was found.
    ''' </summary>
    Private Sub MergeWithSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MergeWithSelectionToolStripMenuItem.Click
        Try
            For i = 0 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(i, pHighlight) = cToMergeColor Then
                    clbDatabase.SetProperty(i, pHighlight, 0)
                    MergeReference(i, nItemRightClick, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
                    Exit For
                End If
            Next
            bItemSelectedToMerge = False
        Catch ex As Exception
            MyLog("Error...MergeWithSelectionToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub FindThisReferenceInDocumentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindThisReferenceInDocumentToolStripMenuItem.Click
        HighlightInDoc(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub

    ''' <summary>
    ''' Clears every field's highlight. Then, for each highlighted list entry, it compares first
    ''' author, year and title with each MedCite block in every FS.CITE field and paints a matching
    ''' field yellow. The value passed in is replaced by the document's own track-revisions setting,
    ''' and that setting is what Finally restores.
    ''' </summary>
    Public Sub HighlightInDoc(ByVal _bTrackRev As Boolean)
        Dim Doc1 As Microsoft.Office.Interop.Word.Document
        Dim AppWord As Microsoft.Office.Interop.Word.Application
        Doc1 = Globals.ThisAddIn.Application.ActiveDocument
        AppWord = Globals.ThisAddIn.Application
        _bTrackRev = Doc1.TrackRevisions
        ' Track revisions is off so that colour changes are not recorded as revisions.
        Doc1.TrackRevisions = False
        Try


            Dim field As Field
            Dim sDoc As String
            Dim i As Integer
            Dim sR As String
            Dim sAU1 As String, sTI As String
            Dim Code() As String

            Dim sAU1_2 As String, sTI2 As String, ch As String
            Dim sYR As String
            For Each field In Doc1.Fields
                field.Result.HighlightColorIndex = WdColorIndex.wdAuto
            Next
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, pHighlight, cHighlight)
            For i = 0 To clbDatabase.Items.Count - 1 '0.7.0
                If clbDatabase.GetProperty(i, pHighlight) = cHighlight Then
                    If i < 0 Then Exit Sub
                    sR = sDB(i)
                    sAU1 = Regex.Match(sR, "<AU1>(.*)</AU1>").Groups(1).Value
                    ' Cut at its last comma, as each citation's first author is below.
                    sAU1 = Regex.Replace(sAU1, "(.*),.*", "$1")
                    sTI = Regex.Match(sR, "<TI>(.*)</TI>").Groups(1).Value
                    sYR = Regex.Match(sR, "<YR>(.*)</YR>").Groups(1).Value
                    For Each field In Doc1.Fields
                        If IsNothing(field.Code.Text) = False Then
                            sDoc = field.Code.Text
                            If System.Text.RegularExpressions.Regex.IsMatch(sDoc, "FS.CITE") = True Then
                                If System.Text.RegularExpressions.Regex.IsMatch(sDoc, "<MedCite") = True Then
                                    ' Text before the first "<MedCite" is dropped, and the rest is
                                    ' split into one piece per citation. The leading empty piece
                                    ' is skipped. Splitting first keeps the greedy tag patterns
                                    ' from spanning two citations.
                                    sDoc = Regex.Match(sDoc, "(<MedCite.*)").Groups(1).Value
                                    Code = System.Text.RegularExpressions.Regex.Split(sDoc, "<MedCite")
                                    For Each c In Code
                                        If c <> "" Then
                                            c = "<MedCite" & c
                                            sAU1_2 = Regex.Match(c, "<AU1>(.*)</AU1>").Groups(1).Value
                                            If System.Text.RegularExpressions.Regex.IsMatch(sAU1_2, ",") Then
                                                sAU1_2 = Regex.Match(sAU1_2, "(.*),").Groups(1).Value
                                            End If
                                            ch = Regex.Match(c, "<YR>(.*)</YR>").Groups(1).Value
                                            sTI2 = Regex.Match(c, "<TI>(.*)</TI>").Groups(1).Value
                                            ' All three values must match exactly. Exit For leaves
                                            ' only this field's citation loop, so the other fields
                                            ' are still checked.
                                            If ch = sYR And sAU1_2 = sAU1 And sTI2 = sTI Then
                                                field.Result.HighlightColorIndex = WdColorIndex.wdYellow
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
            Doc1.TrackRevisions = _bTrackRev

        End Try
    End Sub

    Private Sub ListOnlyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListOnlyToolStripMenuItem.Click
        RemoveAllHighlightInList()
    End Sub

    Private Sub DocumentOnlyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DocumentOnlyToolStripMenuItem.Click
        RemoveAllHighlightInDoc(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub

    Private Sub BothToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BothToolStripMenuItem.Click
        RemoveAllHighlightInList()
        RemoveAllHighlightInDoc(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub
    ''' <summary>
    ''' Resets every item to 0, merge marks included, which is why the merge flag is cleared too.
    ''' </summary>
    Public Sub RemoveAllHighlightInList()


        Try


            For i = 0 To clbDatabase.Items.Count - 1
                clbDatabase.SetProperty(i, pHighlight, 0)
            Next
            bItemSelectedToMerge = False
        Catch ex As Exception
            MyLog("Error...RemoveAllHighlightInList")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same pattern as HighlightInDoc: track revisions is turned off for the recolouring
    ''' and the document's setting is restored in Finally.
    ''' </summary>
    Public Sub RemoveAllHighlightInDoc(ByVal _bTrackRev As Boolean)

        Dim Doc1 As Microsoft.Office.Interop.Word.Document
        Doc1 = Globals.ThisAddIn.Application.ActiveDocument
        _bTrackRev = Doc1.TrackRevisions
        Doc1.TrackRevisions = False
        Try


            Dim field As Field


            For Each field In Doc1.Fields
                field.Result.HighlightColorIndex = WdColorIndex.wdAuto
            Next
        Catch ex As Exception
            MyLog("Error...RemoveAllHighlightInDoc")
        Finally
            Doc1.TrackRevisions = _bTrackRev
        End Try


    End Sub

End Class
