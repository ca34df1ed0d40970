' Turns pasted reference text into a tree of titles and search criteria, looks each checked title
' up in PubMed, and stores every hit as a tagged MedCite record. btnToList_Click builds the tree,
' with each title node holding one child that carries its page, volume, year and journal.
' btnCheckPubmed_Click reads that child, builds a query and calls OneCriteria, which downloads and
' parses the MEDLINE text and hands each record to AddRef. AddRef formats the authors and writes
' the record into sRefs at the running nRefs position. Requests are spaced using
' timeLastPubmedCall and the timer. Only btnToList_Click resets nRefs, so records pile up over
' repeated checks until the list is rebuilt.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class ImportReferenceList
    ' This form is designed to read references from a free format text
    ' and convert them into structured references that fill the sRefs array.

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' MedCite records written by AddRef, indexed by nRefs; OneCriteria fills positions 1 to 1000,
    ''' so position 0 is never set there.
    ''' </summary>
    Public sRefs(1000) As String
    ''' <summary>
    ''' Count of records stored so far. OneCriteria increments it before each store, so the first
    ''' hit lands at index 1.
    ''' </summary>
    Public nRefs As Integer
    ''' <summary>
    ''' Runs parallel to sRefs and holds the tree title that produced each record.
    ''' </summary>
    Public sRefsText(1000) As String
    Private ooMyLog As oMyLog
    ''' <summary>
    ''' Writes a line to the activity log; Invoke runs it on the pane's thread, so workers can use it.
    ''' </summary>
    Public WriteOnly Property sMyLog() As String
        Set(ByVal value As String)
            ' The delegate targets the add-in's log routine. Invoke runs it on the thread that
            ' owns this form and waits for it to finish.
            ooMyLog = AddressOf Globals.ThisAddIn.MyLogSub
            Me.Invoke(ooMyLog, value)
        End Set
    End Property
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnToList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToList.Click

        Dim sMyTitle As String
        Dim oMyNode As TreeNode
        Dim oMySnode As TreeNode
        Dim sNode As String
        Dim sPGC0, sVOC0, sJNC0, sYRC0, sSTC0, sYRSTREG, sRefPart As String
        Dim sRegex, sSep, sRef As String
        Try
            ' Rebuilding the tree also restarts record numbering, so earlier sRefs entries will be
            ' overwritten by the next PubMed check.
            tvRefs.Nodes.Clear()
            nRefs = 0

            sYRC0 = ""
            sVOC0 = ""
            sPGC0 = ""
            sJNC0 = ""
            sRegex = ""
            sMyTitle = ""
            For Each sRefPart In tbRefs.Lines
                If sRefPart <> "" Then
                    ' A line starting with "<" is already tagged. Each field is read straight from
                    ' its tag, and a missing tag gives an empty string.
                    If Regex.IsMatch(sRefPart, "^<") Then
                        sYRC0 = ""
                        sVOC0 = ""
                        sJNC0 = ""
                        sPGC0 = ""
                        sPGC0 = Regex.Match(sRefPart, "<PG>(.*)</PG>").Groups(1).Value
                        sVOC0 = Regex.Match(sRefPart, "<VO>(.*)</VO>").Groups(1).Value
                        sYRC0 = Regex.Match(sRefPart, "<YR>(.*)</YR>").Groups(1).Value
                        sJNC0 = Regex.Match(sRefPart, "<JN>(.*)</JN>").Groups(1).Value
                        sMyTitle = Regex.Match(sRefPart, "<T>(.*)</T>").Groups(1).Value

                    Else
                        ' Strips a leading list number of up to three digits plus one non-word
                        ' character. For example, "12. Smith J..." loses "12." and keeps the
                        ' leading space.
                        sRef = Regex.Replace(sRefPart, "^\d{1,3}(?!\d)\W", "")
                        If sRef <> "" Then
                            sYRC0 = ""
                            sVOC0 = ""
                            sJNC0 = ""
                            sPGC0 = ""
                            sMyTitle = sRef
                            ' The find-terms box describes the field order, such as "JN YR;VO:PG".
                            ' It is consumed from the right, so each field is cut off the end of
                            ' the reference before the next one is looked for.
                            sSTC0 = cmbFindTerms.Text
                            ' Worked example with terms "JN YR;VO:PG" and reference "Nature
                            ' 2001;409:860-921.". PG takes 860 and the ":" separator is trimmed.
                            ' VO then takes 409 and ";" is trimmed. YR takes 2001 and trailing
                            ' spaces are trimmed. JN takes "Nature". The loop stops once the terms
                            ' text is empty.
                            While Regex.IsMatch(sSTC0, "\w+\z")
                                sYRSTREG = Regex.Match(sSTC0, "(\w+)\z").Groups(1).Value
                                sSTC0 = Regex.Replace(sSTC0, "(\w+)\z", "")
                                ' The separator is the non-word character just left of the field
                                ' name. Before the first field it is empty, and Case Else then
                                ' only trims trailing spaces.
                                sSep = Regex.Match(sSTC0, "(\W)\z").Groups(1).Value
                                sSTC0 = Regex.Replace(sSTC0, "(\W)\z", "")
                                Select Case sYRSTREG
                                    Case "PG"
                                        ' Anchored at the end of the text, so the first page is
                                        ' taken from a range such as "860-921." or "860–921".
                                        ' Anything after the dash is removed along with it.
                                        sRegex = "(\w+) *[–-]{0,2} *\w*\.*\z"
                                        sPGC0 = Regex.Match(sRef, sRegex).Groups(1).Value
                                        sRef = Regex.Replace(sRef, sRegex, "")
                                    Case "VO"
                                        sRegex = "(\d+)\(?\d*\)?\z"
                                        sVOC0 = Regex.Match(sRef, sRegex).Groups(1).Value
                                        sRef = Regex.Replace(sRef, sRegex, "")
                                    Case "VOi"
                                        sRegex = "(\d+)\(\d+\)?\z"
                                        sVOC0 = Regex.Match(sRef, sRegex).Groups(1).Value
                                        sRef = Regex.Replace(sRef, sRegex, "")
                                    Case "YR"
                                        ' The greedy ".*" picks the last four-digit run. The
                                        ' second match keeps only the text before it, which drops
                                        ' the year and everything after it.
                                        sRegex = ".*(\d{4}).*?\z"
                                        sYRC0 = Regex.Match(sRef, sRegex).Groups(1).Value
                                        sRef = Regex.Match(sRef, "(.*)\d{4}.*?\z").Groups(1).Value
                                    Case "JN"
                                        sRegex = " *([\w| ]+)\z"
                                        sJNC0 = Regex.Match(sRef, sRegex).Groups(1).Value
                                        sRef = Regex.Replace(sRef, sRegex, "")
                                End Select
                                Select Case sSep
                                    Case "|"
                                        ' A "|" separator means any run of punctuation may sit
                                        ' between fields, so all trailing non-word characters are
                                        ' removed.
                                        sRef = Regex.Replace(sRef, "\W+\z", "")
                                    Case " "
                                        sRef = Regex.Replace(sRef, " +\z", "")
                                    Case Else
                                        sRef = Regex.Replace(sRef, " *" & sSep & " *\z", "")
                                End Select
                            End While
                        End If
                    End If
                    ' btnCheckPubmed_Click parses this bracket format back out with matching
                    ' patterns, so the labels must stay in step with it.
                    sNode = "[PG:" & sPGC0 & "][VO:" & sVOC0 _
                        & "][YR:" & sYRC0 & "][JN:" & sJNC0 & "]"

                    oMyNode = tvRefs.Nodes.Add(sMyTitle)
                    oMyNode.Checked = True
                    ' The criteria child must be Nodes(0). Search results are appended after it
                    ' and later cleared from index 1 upward.
                    oMySnode = oMyNode.Nodes.Add(sNode)
                    oMySnode.Checked = False

                End If
            Next

        Catch ex As Exception
            sMyLog = "btnToList_Click"

        End Try
    End Sub

    Private Sub btnCheckPubmed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckPubmed.Click
        lblMessage.Text = "searching pubmed"
        Dim oMyNode As TreeNode
        Dim oMyDD As TreeNode

        Try
            For Each oMyNode In tvRefs.Nodes
                If oMyNode.Checked Then
                    ' Removes results from an earlier check but keeps the criteria node at index
                    ' 0. Counting down keeps the remaining indexes valid while nodes are removed.
                    For i As Integer = oMyNode.Nodes.Count - 1 To 1 Step -1
                        oMyNode.Nodes(i).Remove()
                    Next
                    Dim sST, sPGC0, sVOC0, sYRC0, sJNC0, sRefText As String
                    ' This local sRefs hides the form's sRefs field inside this method. Here it
                    ' only receives the text list returned by OneCriteria.
                    Dim sRefs As String
                    Dim nC0 As Integer
                    Dim nC As Byte
                    nC = 0
                    nC0 = 0
                    sRefText = oMyNode.Nodes(0).Text
                    sPGC0 = Regex.Match(sRefText, "\[PG:(.*?)\]").Groups(1).Value
                    sVOC0 = Regex.Match(sRefText, "\[VO:(.*?)\]").Groups(1).Value
                    sYRC0 = Regex.Match(sRefText, "\[YR:(.*?)\]").Groups(1).Value
                    sJNC0 = Regex.Match(sRefText, "\[JN:(.*?)\]").Groups(1).Value

                    ' Page, volume and year are all required before a query is sent. The journal
                    ' is added only when the four-term option is selected and a journal was found.
                    If sPGC0 <> "" And sVOC0 <> "" And sYRC0 <> "" Then

                        If rb4pt.Checked And sJNC0 <> "" Then
                            sST = sPGC0 & "[PG] AND " & sVOC0 & "[Volume] AND " & sYRC0 & "[PDAT] AND " & sJNC0 & "[Journal]"
                        Else
                            sST = sPGC0 & "[PG] AND " & sVOC0 & "[Volume] AND " & sYRC0 & "[PDAT]"
                        End If

                        ' Each line returned has the form "[YR AU1] Title(n)". The line becomes
                        ' one child node, and n is its position in sRefs.
                        sRefs = OneCriteria(sST, nC0, oMyNode.Text)
                        Dim aRefs() As String
                        aRefs = Regex.Split(sRefs, "\r\n")
                        For Each sRef As String In aRefs
                            If sRef <> "" Then
                                nC += 1
                                oMyDD = oMyNode.Nodes.Add(sRef)
                                ' One hit stays checked. When a second hit arrives, the first hit
                                ' (Nodes(1)) is unchecked, so multiple hits leave every result
                                ' unchecked for the user to choose.
                                Select Case nC
                                    Case 1
                                        oMyDD.Checked = True
                                    Case 2
                                        oMyNode.Nodes(1).Checked = False
                                End Select
                            End If
                        Next

                    End If
                    ' A non-zero Byte converts to True. A title with no hits, or with incomplete
                    ' criteria, is unchecked.
                    If nC Then
                        oMyNode.ExpandAll()
                    Else
                        oMyNode.Checked = False
                    End If

                End If
            Next
        Catch ex As Exception
            sMyLog = "btnCheckPubmed_Click"

        End Try

    End Sub

    Function OneCriteria(ByRef sST As String, ByRef ncount As Integer, ByRef sRefText As String) As String
        Try
            Dim oStreamReader As System.IO.StreamReader
            Dim oWebRequest As System.Net.WebRequest
            Dim oWebResponse As System.Net.WebResponse
            Dim sLine As String
            Dim sST1 As String
            ' Asks PubMed for MEDLINE-format text, with at most 10 records per query.
            sST1 = "http://www.ncbi.nlm.nih.gov/pubmed?term=" & sST _
                & "&report=medline&format=text&dispmax=10&email=" & Globals.ThisAddIn.UniqueID
            Try
                oWebRequest = System.Net.WebRequest.Create(sST1)
                ' The setting is in seconds and is converted to milliseconds. For example, "15"
                ' gives 15000.
                oWebRequest.Timeout = Int(Val(My.Settings.WebTimeOut) * 1000)
                ' Waits out the spacing gap before sending. The timer is then restarted and the
                ' call time recorded, so the next request is measured from this response.
                LoopTillPubmedGreen()
                oWebResponse = oWebRequest.GetResponse()
                TimerPubmed3perS.Start()
                timeLastPubmedCall = Now
                oStreamReader = New System.IO.StreamReader(oWebResponse.GetResponseStream())
                bPubmedGreen = False
                sLine = oStreamReader.ReadToEnd()
            Catch
                Me.lblMessage.Text = "error retreiving pubmed"
                Return ""
            End Try

            ' MEDLINE continuation lines are indented six spaces. Joining them onto the previous
            ' line keeps each tag's value on one line before the text is split.
            sLine = Regex.Replace(sLine, "\n      ", " ")
            ' Only the text inside the pre block is kept. Singleline lets "." cross line breaks,
            ' and the greedy match runs to the last closing tag.
            sLine = Regex.Match(sLine, "<pre>(.*)</pre>", System.Text.RegularExpressions.RegexOptions.IgnoreCase _
                                        Or RegexOptions.Singleline).Groups(1).Value
            Dim sLinePart(), sPart, sAU1, sAB, sPST, sAU, sAUs(), sSO, sTI, sYR, sPMID, sLC, sVO, sPG As String
            Dim sOut, sLastName, sFirstAU, sJT, sSOFull, sTIShort As String
            Dim nAU As Integer

            sLinePart = Regex.Split(sLine, "\n")
            sPMID = ""
            sAU1 = ""
            ReDim sAUs(50)
            nAU = 0
            sSOFull = ""
            sPST = ""
            sVO = ""
            sPG = ""
            sJT = ""
            sSO = ""
            sTIShort = ""
            sFirstAU = ""
            sTI = ""
            sAB = ""
            sYR = ""
            sOut = ""

            For Each sPart In sLinePart
                ' The leading word is the MEDLINE tag, such as "PMID" or "FAU". A blank line, or
                ' one starting with a non-word character, gives an empty tag and ends a record.
                sLC = Regex.Match(sPart, "(^\w+)").Groups(1).Value
                Select Case sLC
                    Case ""
                        ' A record is saved only once a PMID has been seen. Its fields are then
                        ' cleared so the next record starts empty; sAUs itself is reused, and only
                        ' entries 1 to nAU are read.
                        If Not sPMID = "" Then
                            nRefs += 1
                            ' The storage arrays have upper bound 1000, so numbering past that
                            ' stops the parse with "error".
                            If nRefs > 1000 Then
                                MsgBox("Restart")
                                Return "error"
                            End If
                            sOut = sOut & AddRef(sAU1, sYR, sAUs, nAU, sTI, _
                                    sSO, sVO, sPG, sPMID, sAB, sPST, nRefs) & "(" & nRefs & ")" & vbCrLf
                            sRefsText(nRefs) = sRefText
                            sPMID = ""
                            sAU1 = ""
                            sSOFull = ""
                            nAU = 0
                            sTI = ""
                            sAB = ""
                            sPST = ""
                            sVO = ""
                            sPG = ""
                            sYR = ""
                            sSO = ""
                        End If
                    Case "DP"
                        ' Keeps only the leading digits of the date. For example, "DP  - 2001 Feb
                        ' 15" gives 2001.
                        sYR = Regex.Match(sPart, "^DP  - (\d+)").Groups(1).Value
                    Case "FAU"
                        ' Stops at 49 authors so the 51-slot array is never exceeded. Further FAU
                        ' lines only change the message.
                        If nAU < 49 Then
                            sAU = Regex.Match(sPart, "^FAU - (.*)").Groups(1).Value
                            sLastName = Regex.Match(sAU, "(.*),").Groups(1).Value
                            nAU += 1
                            sAUs(nAU) = sAU
                            If sAU1 = "" Then
                                sAU1 = sAU
                                sFirstAU = Regex.Replace(sLastName, " ", "")
                            End If
                        Else
                            lblMessage.Text = "too many authors"
                        End If
                    Case "VI"
                        sVO = Regex.Match(sPart, "^VI  - (.*)").Groups(1).Value
                    Case "PG"
                        sPG = Regex.Match(sPart, "^PG  - (.*)").Groups(1).Value
                    Case "TA"
                        sSO = Regex.Match(sPart, "^TA  - (.*)").Groups(1).Value
                    Case "JT"
                        sJT = Regex.Match(sPart, "^JT  - (.*)").Groups(1).Value
                    Case "SO"
                        sSOFull = Regex.Match(sPart, "^SO  - (.*)").Groups(1).Value
                    Case "TI"
                        sTI = Regex.Match(sPart, "^TI  - (.*)").Groups(1).Value
                        HTML2Txt(sTI)
                        ' A title with no lowercase letters is treated as all capitals. It becomes
                        ' sentence case, so "CANCER IN MICE." becomes "Cancer in mice.".
                        If Not Regex.IsMatch(sTI, "[a-z]") Then
                            sTI = Mid(sTI, 1, 1) & Mid(sTI, 2, Len(sTI) - 1).ToLower
                        End If
                        sTIShort = Regex.Match(sTI, "(.*?)\.?\z").Groups(1).Value

                    Case "PST"
                        sPST = Regex.Match(sPart, "^PST - (.*)").Groups(1).Value
                    Case "PMID"
                        sPMID = Regex.Match(sPart, "^PMID- (\d+)").Groups(1).Value
                End Select
            Next
            Return sOut
        Catch ex As Exception
            sMyLog = "OneCriteria"
            Return ""
        End Try
    End Function

    Function AddRef(ByRef sAU1 As String, ByRef sYR As String, ByRef sAUs() As String, ByRef nAU As Integer, _
               Optional ByRef sTI As String = "", Optional ByRef sJN As String = "", _
               Optional ByRef sVO As String = "", Optional ByRef sPG As String = "", _
               Optional ByRef sPMID As String = "", Optional ByRef sAbstract As String = "", _
               Optional ByRef sPST As String = "", Optional ByRef nIndex As Integer = -2, _
               Optional ByRef sNotes As String = "", Optional ByRef sHead As String = "", Optional ByVal bForceUpdate As Boolean = False) As String

        Try
            Dim myDocument As Microsoft.Office.Interop.Word.Document
            Dim myApp As Microsoft.Office.Interop.Word.Application
            Dim iAU, nAUT, nAUT2 As Integer
            Dim sAUT1, sAU As String
            Dim sAUOut As String
            Dim sAUT As String
            myApp = Globals.ThisAddIn.Application
            myDocument = myApp.ActiveDocument


            ' When the record has no first author, "NoAuthors" is used in the label and in the AU1
            ' tag.
            If sAU1 = "" Then sAU1 = "NoAuthors"
            ' Keeps the surname. For example, "Smith, John A" matches up to ", " and gives
            ' "Smith".
            If Regex.IsMatch(sAU1, " ") Then sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value

            sAUOut = ""
            sAU = ""
            sAUT1 = ""
            iAU = 1
            ' VB compares an unset string element as equal to "", so arrays filled from index 1 by
            ' OneCriteria start at 1.
            If sAUs(0) <> "" Then iAU = 0
            For nAUT = iAU To nAU
                If Regex.IsMatch(sAUs(nAUT), ",") Then
                    sAUT1 = Regex.Match(sAUs(nAUT), "(.*?),").Groups(1).Value
                    sAU = Regex.Match(sAUs(nAUT), ", ?(.*)").Groups(1).Value
                    ' Names written with a comma are reduced to initials. For example, "Smith,
                    ' John Andrew" becomes "J A", then "J. A. ", and is stored as "Smith, J. A.".
                    sAU = Regex.Replace(sAU, "([A-Z])[a-z]*", "$1")
                    sAU = Regex.Replace(sAU, "([A-Z])\.? ?", "$1. ")
                Else
                    ' Names without a comma are read as surname then initials. For example, "Smith
                    ' JA" gives "Smith" and "J. A. ".
                    sAUT1 = Regex.Match(sAUs(nAUT), "(.*?),? ").Groups(1).Value
                    sAU = Regex.Match(sAUs(nAUT), ".*? (.*)").Groups(1).Value
                    sAU = Regex.Replace(sAU, "([A-Z])\.? ?", "$1. ")
                End If

                HTML2Txt(sAUT1)
                ' The caller's array is overwritten in place with the formatted "Surname, I. I."
                ' form.
                sAUs(nAUT) = sAUT1 & ", " & RTrim(sAU)
            Next

            sAUT = ""
            For nAUT2 = iAU To nAU
                sAUT = sAUT & "<AU>" & sAUs(nAUT2) & "</AU>"
            Next

            ' Articles not yet in print get fixed volume and page text. Because these are ByRef,
            ' the caller's variables change too.
            If sPST = "aheadofprint" Then
                sVO = "In Press"
                sPG = "Online"
            End If

            ' The returned label is year and first surname in brackets followed by the title. For
            ' example, "[2001 Smith] Title.".
            AddRef = "[" & sYR & " " & sAU1 & "] " & sTI
            ' Writes the tagged record at nIndex. OneCriteria passes the running nRefs, so each
            ' hit gets its own slot.
            sRefs(nIndex) = "<MedCite><AU1>" & sAU1 & "</AU1><YR>" & sYR _
                & "</YR><AUS>" & sAUT & "</AUS><TI>" & sTI & "</TI><JN>" _
                & sJN & "</JN><PG>" & sPG & "</PG><PMID>" & sPMID & "</PMID>" _
                & "<VO>" & sVO & "</VO><Notes>" & sNotes & "</Notes>" _
                & "<Head>" & sHead & "</Head></MedCite>"
        Catch ex As Exception
            sMyLog = "error..AddRef"
            Return ""
        End Try
    End Function

    Function fOUTPUT(ByRef sAU1 As String, ByRef sAU As String, ByRef sTI As String, _
                   ByRef sAB As String, ByRef sSO As String, ByRef sPST As String, _
                   ByRef sPMID As String, ByRef sYR As String) As String

        Dim sTT As String

        ' Because sSO is ByRef, the marker is also appended to the caller's variable.
        If sPST = "aheadofprint" Then
            sSO = sSO & " (online-in press)"
        End If

        sTT = "[YR AU1] TI"
        ' Wraps each run of capitals or digits in braces, turning "[YR AU1] TI" into "[{YR} {AU1}]
        ' {TI}". The next three replacements leave this template unchanged, since it has no
        ' lowercase letter, "|" or ">".
        sTT = Regex.Replace(sTT, "([A-Z0-9]+)", "{$1}")
        sTT = Regex.Replace(sTT, "(?<F>[a-z])({.*?})", "\${F} $1 \${F}0")
        sTT = Regex.Replace(sTT, "\|", vbCrLf)
        sTT = Regex.Replace(sTT, ">", " \tab0")

        ' Each placeholder is then swapped for its value. For example, year 2001, author Smith and
        ' title "Title." give "[2001 Smith] Title.".
        sTT = Regex.Replace(sTT, "{AU1}", sAU1)
        sTT = Regex.Replace(sTT, "{AU}", sAU)
        sTT = Regex.Replace(sTT, "{AB}", sAB)
        sTT = Regex.Replace(sTT, "{PMID}", sPMID)
        sTT = Regex.Replace(sTT, "{YR}", sYR)
        sTT = Regex.Replace(sTT, "{SO}", sSO)
        sTT = Regex.Replace(sTT, "{TI}", sTI)

        fOUTPUT = sTT
    End Function

    ''' <summary>
    ''' Decodes only the entities listed in HtmlEntityEvaluator; others pass through unchanged.
    ''' </summary>
    Sub HTML2Txt(ByRef sText As String)
        ' The pattern takes an ampersand, a word and an optional semicolon. "&amp;", and "&gt"
        ' without its semicolon, are returned as they are.
        sText = Regex.Replace(sText, "(&\w+;?)", AddressOf HtmlEntityEvaluator)
    End Sub

    Private Function HtmlEntityEvaluator(ByVal m As Match) As String
        Select Case m.Groups(0).Value
            Case "&gt;"
                Return ">"
            Case "&lt;"
                Return "<"
            Case "&ndash;"
                Return "-"
            Case "&mdash;"
                Return "--"
            Case "&quot;"
                Return """"
            Case Else
                Return m.Groups(0).Value
        End Select
    End Function

    Private Sub ImportDatabaseSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportDatabaseSelectionToolStripMenuItem.Click
        ' The selection arrives as one string with "|" between references, and each reference
        ' becomes a line of the text box.
        tbRefs.Lines = Regex.Split(Globals.ThisAddIn.CiteManSelectedRefs, "\|")
    End Sub

    Private Sub tbRefs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbRefs.MouseDown
        'when the MouseDown event is raised 
        'Check which mouse button was clicked By the user. 
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' display the context menus at the current mouse pointer location 
            Me.cmsImportList.Show(MousePosition, ToolStripDropDownDirection.AboveRight)
        End If
    End Sub

    Private Sub FixPDFToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixPDFToolStripMenuItem.Click
        Dim sPDFtext As String
        sPDFtext = Me.tbRefs.Text
        ' Line breaks are first swapped for a marker so lines can be rejoined. A break is restored
        ' only before a number followed by a period, so "1. Smith J\r\nNature\r\n2. Doe" becomes
        ' "1. Smith J Nature" and "2. Doe".
        sPDFtext = Regex.Replace(sPDFtext, "\r\n", "{}{}")
        sPDFtext = Regex.Replace(sPDFtext, "{}{}(\d+\.)", vbCrLf & "$1")
        sPDFtext = Regex.Replace(sPDFtext, "{}{}", " ")
        Me.tbRefs.Text = sPDFtext

    End Sub

    ''' <summary>
    ''' Set True by each timer tick and False after each PubMed response is read.
    ''' </summary>
    Public bPubmedGreen As Boolean = True
    ''' <summary>
    ''' Time of the last PubMed response. LoopTillPubmedGreen measures its wait from this value.
    ''' </summary>
    Public timeLastPubmedCall As Date

    Private Sub TimerPubmed3perS_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPubmed3perS.Tick
        bPubmedGreen = True
    End Sub
    Public Sub LoopTillPubmedGreen()
        ' There is no wait before the first request, because the timer has not yet been started.
        If TimerPubmed3perS.Enabled Then
            ' Blocks the calling thread in 100 ms steps until 340 ms have passed since the last
            ' response. That allows just under three requests per second.
            While Now.Subtract(timeLastPubmedCall).TotalMilliseconds < 340
                Threading.Thread.Sleep(100)
            End While
        End If

    End Sub

    ''' <summary>
    ''' The ByRef signature has to match the add-in's log routine, so that AddressOf can bind to it
    ''' in sMyLog.
    ''' </summary>
    Public Delegate Sub oMyLog(ByRef sRef As String)
End Class
