' Fetches the PubMed record for a PMID in MEDLINE text form, reads its tagged lines into year,
' authors, title, journal, volume, pages, abstract and status, and hands them to AddRef.
' PastePubmedLink cleans the title through HTML2Txt, which relies on HtmlEntityEvaluator. It then
' either updates a matching entry in clbDatabase or inserts at a given index. The remaining
' handlers drive the reference list: they toggle the heading editor with a short drag-and-drop
' lockout, add a blank user reference, and run fixes and updates or flip update-on-insert when
' Ctrl is held.
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' A negative nIndex means search clbDatabase for an existing entry; any other value inserts at
    ''' that index. For example, DP "2010", FAU "Smith, John A" and TI "Cell growth." give SearchID
    ''' "[2010 Smith] Cell growth".
    ''' </summary>
    Public Sub PastePubmedLink(ByVal PMID As String, Optional ByVal nIndex As Integer = -1)
        Try
            Dim d As Word.Document
            Dim wordApp As Word.Application = Globals.ThisAddIn.Application
            d = wordApp.ActiveDocument
            If IsNothing(d) Then Exit Sub

            Dim SearchString As String
            Dim SearchMainText As String
            Dim SearchAbstract As String
            Dim ReferenceDetail As String
            Dim Abstract As String

            Dim DP, FAU, VI, PG, TA, JT, PST, PMID2 As String
            Dim jrnlname, SO, TI As String
            Dim strReply As String
            TI = ""
            DP = ""
            SearchMainText = "AL_get.{0,100}?span> (\d+)"
            SearchAbstract = ""
            Abstract = "p class=""abstract"">(.*?)</p>"

            Dim searchstring2 As String = PMID & "[PMID]"
            ' The query is the PMID tagged as a PMID term, asking for one record in the MEDLINE
            ' text report, with the add-in's UniqueID sent as the email parameter.
            Dim url As String = "http://www.ncbi.nlm.nih.gov/pubmed?term=" & searchstring2 & "&report=medline&format=text&dispmax=1&email=" & Globals.ThisAddIn.UniqueID

            'Fetch html page
            Dim request As System.Net.WebRequest
            Dim response As System.Net.WebResponse
            Try
                request = System.Net.WebRequest.Create(url)
                ' WebTimeOut is read as seconds: Val takes the leading number and Int truncates
                ' after scaling, so "7.5" becomes 7500 ms.
                request.Timeout = CInt(Int(Val(My.Settings.WebTimeOut) * 1000))
                response = request.GetResponse()

                ' The request has already been sent by this point. Afterwards the code waits in
                ' LoopTillPubmedGreen, restarts TimerPubmed3perS, stamps the call time and clears
                ' bPubmedGreen, so the next fetch waits until the flag turns true again.
                LoopTillPubmedGreen()
                TimerPubmed3perS.Start()
                timeLastPubmedCall = Now

                Dim reader As System.IO.StreamReader
                reader = New System.IO.StreamReader(response.GetResponseStream())
                bPubmedGreen = False
                strReply = reader.ReadToEnd()
            Finally
            End Try

            Dim TG As String
            Dim fauAuthor As String
            Dim ReferenceAuthorList As String
            Dim FirstAuthor As String
            Dim ReferenceAuthorNumber, m As Integer
            Dim PurgedAuthorList() As String

            ' MEDLINE continuation lines are indented six spaces, so joining them with a space
            ' puts each tag's whole value on one line before splitting.
            strReply = Regex.Replace(strReply, "\n      ", " ")
            ' Singleline lets the greedy match span lines from the first <pre> to the last </pre>.
            ' A reply without one yields an empty string, no tags and the NoAuthors fallback.
            strReply = Regex.Match(strReply, "<pre>(.*)</pre>", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value

            Dim sArr() As String
            sArr = Regex.Split(strReply, "\n") 'Break into a string array at line boundaries.  Each line will be now be processed on its own

            ReferenceDetail = ""
            ReferenceAuthorList = ""
            PurgedAuthorList = New String(50) {}
            ReferenceAuthorNumber = 0
            SO = ""
            PST = ""
            VI = ""
            PG = ""
            JT = ""
            TA = ""
            jrnlname = ""
            FirstAuthor = ""
            DP = ""
            PMID2 = ""
            SearchString = ""
            For Each S As String In sArr
                ' TG is the run of word characters at the start of the line. Lines that start
                ' otherwise give an empty tag and fall through every case.
                TG = Regex.Match(S, "(^\w+)").Groups(1).Value
                Select Case TG
                    Case "DP"
                        ' Only the leading digits are kept, so "2010 Mar 5" becomes "2010".
                        DP = Regex.Match(S, "^DP  - (\d+)").Groups(1).Value
                    Case "FAU"
                        FAU = Regex.Match(S, "^FAU - (.*)").Groups(1).Value
                        ' The greedy group takes everything before the last comma: "Smith, John A"
                        ' gives "Smith". A name with no comma gives an empty string.
                        fauAuthor = Regex.Match(FAU, "(.*),").Groups(1).Value

                        ReferenceAuthorNumber += 1
                        ' Authors fill slots from 1 and slot 0 stays unused; the list grows past
                        ' 50 authors.
                        If ReferenceAuthorNumber > UBound(PurgedAuthorList) Then ReDim Preserve PurgedAuthorList(ReferenceAuthorNumber)
                        PurgedAuthorList(ReferenceAuthorNumber) = FAU

                        'only care about the first author for now
                        If ReferenceAuthorList = "" Then
                            ReferenceAuthorList = FAU
                            FirstAuthor = Regex.Replace(fauAuthor, " ", "")
                        End If
                    Case "VI"
                        VI = Regex.Match(S, "^VI  - (.*)").Groups(1).Value
                    Case "PG"
                        PG = Regex.Match(S, "^PG  - (.*)").Groups(1).Value
                    Case "TA"
                        TA = Regex.Match(S, "^TA  - (.*)").Groups(1).Value
                    Case "JT"
                        JT = Regex.Match(S, "^JT  - (.*)").Groups(1).Value
                    Case "SO"
                        SO = Regex.Match(S, "^SO  - (.*)").Groups(1).Value
                    Case "TI"
                        TI = Regex.Match(S, "^TI  - (.*)").Groups(1).Value
                        HTML2Txt(TI)
                        ' A title with no lowercase letters is recased to keep only its first
                        ' character: "GENE MAP" becomes "Gene map".
                        If Not Regex.IsMatch(TI, "[a-z]") Then
                            TI = Mid(TI, 1, 1) + Mid(TI, 2, Len(TI) - 1).ToLower
                        End If
                        ' The lazy group with an optional dot before the end drops one trailing
                        ' period from the title, so "Cell growth." gives "Cell growth".
                        jrnlname = Regex.Match(TI, "(.*?)\.?\z").Groups(1).Value
                    Case "AB"
                        SearchAbstract = Regex.Match(S, "^AB  - (.*)").Groups(1).Value
                    Case "PST"
                        PST = Regex.Match(S, "^PST - (.*)").Groups(1).Value
                End Select
            Next

            ' With no FAU lines the surname slot of SearchID becomes "NoAuthors" rather than
            ' empty.
            If FirstAuthor = "" And ReferenceAuthorNumber = 0 Then  'rescue case where authors are not part of the reply from pubmed

                FirstAuthor = "NoAuthors"

            End If

            'Put together the year, first author surname and title,
            'create a string from that and try comparing the it to the reference list
            'without this check, after a change (sort, new citation), re-running the macro may make some refs duplicates

            Dim SearchID As String
            SearchID = "[" & DP & " " & FirstAuthor & "] " & jrnlname

            Dim nCLBIndex As Integer = -2
            Dim bIsInsert As Byte = 0
            If nIndex < 0 Then
                ' InStr returns a positive position on a hit, so the first item whose text
                ' contains SearchID wins. With no hit nCLBIndex stays -2.
                For m = 0 To clbDatabase.Items.Count - 1
                    If InStr(clbDatabase.GetText(m), SearchID) Then
                        nCLBIndex = m
                        Exit For
                    End If
                Next
            Else
                nCLBIndex = nIndex
                bIsInsert = 1
            End If

            ' PurgedAuthorList is passed 1-based with ReferenceAuthorNumber as the count, and
            ' bIsInsert marks the explicit-index case.
            AddRef(ReferenceAuthorList, DP, PurgedAuthorList, ReferenceAuthorNumber, TI, TA, VI, PG, PMID, SearchAbstract, PST, nCLBIndex, , , bIsInsert)
        Catch ex As Exception
            MyLog("Error...PastePubmedLink")
        End Try
    End Sub

    Public Sub HTML2Txt(ByRef sText As String)
        Try
            ' The pattern matches an ampersand, word characters and an optional semicolon. Each
            ' match goes to HtmlEntityEvaluator, and sText is replaced in place through ByRef.
            sText = Regex.Replace(sText, "(&\w+;?)", AddressOf HtmlEntityEvaluator)
        Catch ex As Exception
            MyLog("Error...HTML2Txt")
        End Try
    End Sub

    ''' <summary>
    ''' Only six semicolon-terminated entities are mapped; anything else, such as "&amp;amp;" or
    ''' "&amp;gt" without its semicolon, is returned unchanged.
    ''' </summary>
    Private Function HtmlEntityEvaluator(ByVal m As Match) As String
        Try
            Dim s As String = m.Groups(0).Value
            If s = "&gt;" Then Return ">"
            If s = "&lt;" Then Return "<"
            If s = "&ndash;" Then Return "-"
            If s = "&mdash;" Then Return "--"
            If s = "&quot;" Then Return """"
            If s = "&apos;" Then Return "'"
            Return m.Groups(0).Value

        Catch ex As Exception
            MyLog("Error...MatchEvaluator")
            Return ""
        End Try
    End Function

    Private Sub clbDatabase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clbDatabase.SelectedIndexChanged
        Try
            ' Selection changes made by the code itself are ignored.
            If bInternalSelectionChange Then Exit Sub

            Dim bHeading As Boolean = (clbDatabase.GetProperty(clbDatabase.SelectedIndex, CustomCheckedListBox.DataIndex.HasCode) = 1)
            ' When the row's heading flag equals the editor's current visibility, the editor is
            ' flipped and grid row 2 is sized to match, 0 when hidden and 32 when shown. Each flip
            ' also starts the drag-and-drop lockout.
            If bHeading = tbEditHeading.Visible Then
                If tbEditHeading.Visible Then
                    tbEditHeading.Visible = False
                    tlpCLB.RowStyles(2).Height = 0
                Else
                    tbEditHeading.Visible = True
                    tlpCLB.RowStyles(2).Height = 32
                End If

                'disable dragdrop for the remaining period
                bDisableDragDrop = True
                TimerReEnableDragDrop.Start()
            End If

            If bHeading Then
                ' The reference is pushed to the reference manager only while its task pane is
                ' visible and bInternalChange is set.
                If Globals.ThisAddIn.TaskPaneRefMan.Visible And bInternalChange Then
                    Globals.ThisAddIn.RefManReference = sDB(clbDatabase.SelectedIndex)
                End If
            End If

        Catch ex As Exception
            MyLog("Error...clbDatabase_SelectedIndexChanged")
        End Try
    End Sub
    Private Sub TimerReEnableDragDrop_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerReEnableDragDrop.Tick
        ' Stopping the timer on its first tick makes the lockout a single interval.
        bDisableDragDrop = False '  're-enable dragdrop
        TimerReEnableDragDrop.Stop()
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAdd.Click
        Try
            Dim ReferenceDetail As String = ""
            Dim RefGuid As String = ""
            Dim AddID As String = ""
            Dim AddIDn As Integer = 1
            Dim AddUser As String = "USER"
            Dim TmpAuthor(1) As String
            TmpAuthor(1) = ""
            ' The blank reference carries "USER" as its source, and a one-slot author array with
            ' count 1 follows the 1-based author convention.
            AddRef(ReferenceDetail, RefGuid, TmpAuthor, AddIDn, AddID, , , , AddUser)
            Globals.ThisAddIn.ShowRefDet(sDB(clbDatabase.SelectedIndex))    'close and re-open

            'select the new reference at the end of the list
            clbDatabase.SelectedIndex = clbDatabase.Items.Count - 1
        Catch ex As Exception
            MyLog("Error...btnAdd_Click")
        End Try
    End Sub

    Private Sub btnUpdateRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbUpdate.Click
        ' Holding Ctrl only toggles bUpdateWhenInsertingRef and reports it, skipping the update.
        If ((Control.ModifierKeys And Keys.Control) <> 0) Then
            bUpdateWhenInsertingRef = Not bUpdateWhenInsertingRef
            Msg.Text = "Update reference turned " & IIf(bUpdateWhenInsertingRef, "On", "Off")
            Exit Sub
        End If
        ' Fixes run before the document and list update, and both receive the document's current
        ' track-changes setting.
        RunAllFixes(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        UpdateDocAndList(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub

End Class
