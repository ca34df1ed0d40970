' Searches PubMed from a Word add-in pane and shows the results as RTF in rtbOutput or pastes them
' into the active document. A search term can come from tbSearchTerm, the clipboard, the Word
' selection or the sST property, and is passed to GetPubmed. GetPubmed splits the term on "|" and
' calls OneCriteria once per part. OneCriteria downloads MEDLINE text, parses its tagged lines
' into fields, formats each record with fOUTPUT using the template in cmbOutput, and stores a
' tagged citation in sRefs through AddRef. nRefs and sRefs are shared across those calls and nRefs
' restarts at 0 in each GetPubmed. Requests are spaced by TimerPubmed3perS and timeLastPubmedCall.
Imports System.Net
Imports Microsoft.Office.Interop
Imports System.Threading
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Object

Public Class Pubmed

    ''' <summary>
    ''' Signature matching Globals.ThisAddIn.MyLogSub, so sMyLog can hand it to Invoke.
    ''' </summary>
    Public Delegate Sub oMyLog(ByRef sRef As String)

    ''' <summary>
    ''' Slots 0 to 1000; OneCriteria fills them from index 1 through AddRef, one tagged citation per
    ''' record, and stops once nRefs passes 1000.
    ''' </summary>
    Public sRefs(1000) As String 'array to hold references
    ''' <summary>
    ''' Running count of records parsed since GetPubmed last reset it; it also picks the sRefs slot
    ''' for each record.
    ''' </summary>
    Public nRefs As Integer
    Public sRefsText(1000) As String 'array to hold references

    ''' <summary>
    ''' The new term travels as the event's sender argument; sToSearch_changed reads it back as a
    ''' string.
    ''' </summary>
    Public Event sSTChanged As EventHandler
    Public WriteOnly Property sST() As String
        Set(ByVal value As String)
            RaiseEvent sSTChanged(value, New System.EventArgs())
        End Set
    End Property

    Public bInternalChange As Boolean = True
    ''' <summary>
    ''' Runs a search with a fixed template: bold first author and bold year, then a paragraph, the
    ''' literal text Abstract, another paragraph and the abstract.
    ''' </summary>
    Private Sub sToSearch_changed(ByVal sST As String, ByVal e As EventArgs) Handles Me.sSTChanged
        'look for pubmed search terms from main form
        tbSearchTerm.Text = sST
        cmbOutput.Text = "bAU1 bYR|**Abstract**|AB"
        tsbHere.PerformClick()

    End Sub

    Private ooMyLog As oMyLog
    ''' <summary>
    ''' Writes a line to the activity log; Invoke runs it on the pane's thread, so workers can use it.
    ''' </summary>
    Public WriteOnly Property sMyLog() As String
        Set(ByVal value As String)
            ooMyLog = AddressOf Globals.ThisAddIn.MyLogSub
            Me.Invoke(ooMyLog, value)
        End Set
    End Property
    ''' <summary>
    ''' Default term; only the field initializer uses it here.
    ''' </summary>
    Private sSearchTerm As String = "doe jd[au]"
    ''' <summary>
    ''' Record limit sent as dispmax; GetPubmed keeps it and tbDispMax in step.
    ''' </summary>
    Private sDispMax As String = "3"
    ''' <summary>
    ''' GetPubmed turns "CV" into "docsum" and sets a local flag.
    ''' </summary>
    Private sReport As String = "Abstract" 'pubmed xml
    ''' <summary>
    ''' These RTF control words shadow the Visual Basic vbTab and vbCrLf constants inside this
    ''' class, so every vbCrLF here adds an RTF paragraph break, not CR LF.
    ''' </summary>
    Public vbTab As String = " \tab0 "
    Public vbCrLF As String = " \par0 "
    ''' <summary>
    ''' Set by tbSearchTerm_KeyDown and read by tbSearchTerm_KeyPress, which follows it for the same
    ''' key.
    ''' </summary>
    Private bHandled As Boolean = False
    ''' <summary>
    ''' Cleared after each request and set again by each timer tick.
    ''' </summary>
    Public bPubmedGreen As Boolean = True
    ''' <summary>
    ''' Time of the last request; LoopTillPubmedGreen measures the 340 ms gap from it.
    ''' </summary>
    Public timeLastPubmedCall As Date

    Private Sub btnFindAbstract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbHere.Click
        'get pubmed output
        Dim sTemp As String
        sTemp = GetPubmed()
        ' RTF \fs counts half-points, so a font size box value of 20 gives 10-point text.
        sTemp = "{\rtf1\ansi\fs" & nudFontSize.Value & " " & sTemp & "}"
        rtbOutput.Rtf = sTemp

    End Sub

    ''' <summary>
    ''' The output box stays 225 px shorter than the form once the form is over 300 px tall, so a
    ''' 500 px form gives a 275 px box. The PubMed button stays 120 px from the right edge.
    ''' </summary>
    Private Sub Pubmed_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim nHeight As Integer
        nHeight = Me.Height
        If nHeight > 300 Then
            rtbOutput.Height = nHeight - 225
        Else
        End If
        tsbPubmed.Left = Me.Width - 120
    End Sub

    ''' <summary>
    ''' Pastes the formatted search result into the active Word document as a new paragraph, at a
    ''' fixed \fs18 (9 point) size.
    ''' </summary>
    Private Sub tsbDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDocument.Click
        'paste to word from clipboard
        Dim oApp As Word.Application
        Dim oDoc As Word.Document

        oApp = Globals.ThisAddIn.Application
        oDoc = oApp.ActiveDocument
        If IsNothing(oDoc) Then Exit Sub

        Dim sTemp As String

        ' The leading paragraph break puts the "found" line on its own line in the pasted block.
        sTemp = vbCrLF & GetPubmed()

        'process
        sTemp = "{\rtf1\ansi\fs18 " & sTemp & "}"
        ' Replaces whatever the clipboard held, because Word receives the RTF through Paste.
        Windows.Forms.Clipboard.SetData("Rich Text Format", sTemp)
        ' In Word's WdUnits, 6 is wdStory, so EndKey moves the cursor to the end of the document
        ' body.
        oApp.Selection.EndKey(6) 'move to end of line
        oApp.Selection.InsertParagraph()
        oApp.Selection.Paste()

    End Sub

    ''' <summary>
    ''' Returns "" when Word has no active document. Otherwise it returns "found: N" followed by
    ''' each record formatted by OneCriteria, where N is the number of records parsed.
    ''' </summary>
    Public Function GetPubmed() As String
        Dim oApp As Word.Application
        Dim oDoc As Word.Document

        oApp = Globals.ThisAddIn.Application
        oDoc = oApp.ActiveDocument
        If IsNothing(oDoc) Then Return ("")

        Dim bCV As Boolean = False
        If sReport = "CV" Then bCV = True : sReport = "docsum" 'is csv

        ' An empty limit box is refilled from the last value; otherwise the typed value becomes
        ' the new limit.
        If tbDispMax.Text = "" Then
            tbDispMax.Text = sDispMax
        Else
            sDispMax = tbDispMax.Text
        End If

        Dim sTemp As String
        Dim sList As String 'final output

        sTemp = tbSearchTerm.Text

        'process refs
        sList = ""
        Dim nCount As Integer = 0, nTotalCount As Integer
        nRefs = 0
        ' InStr gives a position, and any non-zero position counts as True. For example, "doe
        ' jd[au]|roe a[au]" runs two searches, joins their text and adds their counts.
        If InStr(sTemp, "|") Then
            For Each element As String In System.Text.RegularExpressions.Regex.Split(sTemp, "\|")
                ' OneCriteria adds to nCount by reference, so it is zeroed before each part.
                nCount = 0
                sList = sList & OneCriteria(element, nCount)
                nTotalCount = nTotalCount + nCount
            Next
            sList = "found: " & Format(nTotalCount, "") & vbCrLF & sList
        Else
            sList = OneCriteria(sTemp, nCount)
            sList = "found: " & Format(nCount, "") & vbCrLF & sList
        End If

        Return (sList)

    End Function

    ''' <summary>
    ''' Fetches one query as MEDLINE text, keeps the text between &lt;pre&gt; tags, and joins
    ''' continuation lines (LF followed by six spaces) so each field sits on one line. Each line is
    ''' then read by its leading tag. A line with no leading word ends a record, but only if a PMID
    ''' was seen; the record is then formatted, stored and counted in nCount.
    ''' </summary>
    Public Function OneCriteria(ByRef sST As String, ByRef nCount As Integer) As String
        'list [YR AU1] TI
        Try

            'url for query usgin esearch
            'start with params that stay the same
            Dim myUri As String = "http://www.ncbi.nlm.nih.gov/pubmed?term=" & sST & "&report=medline&format=text&dispmax=" & sDispMax _
            & "&email=" & Globals.ThisAddIn.UniqueID

            Dim sRequest As WebRequest
            Dim sResponse As WebResponse
            Dim oStreamReader As StreamReader
            Dim sList As String

            Try
                sRequest = WebRequest.Create(myUri)
                ' The setting is in seconds: "2.5" gives 2500 ms, and text Val cannot read gives
                ' 0.
                sRequest.Timeout = Int(Val(My.Settings.WebTimeOut) * 1000)
                sResponse = sRequest.GetResponse()
                ' Waits until 340 ms have passed since the previous request whenever the timer is
                ' running, then restarts the timer and stamps the time for the next call.
                LoopTillPubmedGreen()
                TimerPubmed3perS.Start()
                timeLastPubmedCall = Now()
                oStreamReader = New StreamReader(sResponse.GetResponseStream())
                bPubmedGreen = False
                sList = oStreamReader.ReadToEnd
            Catch
                ' Any failure while requesting or reading shows a message and returns "", leaving
                ' nCount unchanged for this part.
                MsgBox("Prolem retreiving pubmed")
                Return ("")
            End Try

            'remove double spaces at beginning of lines
            'this applies to only abstract, not title
            sList = Regex.Replace(sList, vbLf & "      ", " ")

            'process
            'remove everything but pre text from xml output
            sList = Regex.Match(sList, "<pre>(.*)</pre>", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value

            'split lines
            Dim sMatches() As String = Regex.Split(sList, vbLf)
            Dim sMatch, sKey, sLastKey, sFAU, sAU, sAUp, sAU1, sTI, sTIshort, sAB, sJN, sPMID, sPST As String
            Dim sYR, sVO, sPages, sTA, sSO, sOutput, sTemp As String

            'loop through nrefs and produce output.
            sAU1 = "" : sFAU = "" : sAUp = "" : sJN = "" : sPMID = ""
            sTI = "" : sAB = "" : sTIshort = "" : sOutput = "" : sPST = "" : sSO = ""
            sYR = "" : sVO = "" : sPages = "" : sTA = ""

            Dim nAu As Integer = 0
            ' Slot 0 stays empty here, so AddRef starts at slot 1.
            Dim sAUs(50) As String  'split au string into au1...

            For Each sMatch In sMatches
                ' The leading run of word characters is the tag, so "PMID- 123" gives "PMID" and
                ' "AU  - Doe J" gives "AU". Lines starting with a space or a blank line give "".
                sKey = Regex.Match(sMatch, "(^\w+)").Groups(1).Value
                Select Case sKey
                    Case ""
                        If sPMID <> "" Then
                            'output finished ref
                            nRefs = nRefs + 1 'index starts at 1
                            ' Past the 1000 slots of sRefs, parsing stops and "error" becomes the
                            ' text for this part.
                            If nRefs > 1000 Then
                                MsgBox("Restart")
                                Return ("error")
                            End If
                            nCount = nCount + 1
                            ' Argument order matters: the first full author fills {AU1}, the
                            ' comma-joined author list fills {AU}, and the TA abbreviation fills
                            ' {JN}.
                            sOutput = sOutput & fOUTPUT(sFAU, sAU1, sTI, sAB, sSO, sPST, sPMID, sYR, sTA, sVO, sPages) & vbCrLF
                            ' AddRef stores the citation in sRefs(nRefs); by reference it also
                            ' rewrites sFAU to a surname and sAUs entries to initials form.
                            sTemp = AddRef(sFAU, sYR, sAUs, nAu, sTI, sTA, sVO, sPages, sPMID, sAB, sPST, nRefs) & "(" & nRefs & ")" & vbCrLF
                            ' DP, TA and JT are not cleared here, so each keeps its value until
                            ' the next record supplies its own.
                            sPMID = "" : sFAU = "" : sSO = "" : sAU1 = ""
                            nAu = 0
                            sTI = "" : sAB = "" : sPST = "" : sVO = "" : sPages = ""
                        End If

                    Case "DP" ' same as YR
                        ' Keeps only the leading digits of the date, which is the year.
                        sYR = Regex.Match(sMatch, "^DP  - (\d+)").Groups(1).Value

                    Case "FAU"
                        'first 50 authors
                        If nAu < 49 Then
                            sAU = Regex.Match(sMatch, "^FAU - (.*)").Groups(1).Value 'tag and space not included in value
                            ' The greedy match runs to the last comma, so "Doe, Jane Q" gives
                            ' "Doe".
                            sLastKey = Regex.Match(sAU, "(.*),").Groups(1).Value 'trailing with tab
                            nAu = nAu + 1
                            sAUs(nAu) = sAU
                            If sFAU = "" Then 'first author
                                sFAU = sAU
                                sAU1 = sFAU
                                sAUp = Regex.Replace(sLastKey, " ", "")
                            Else
                                ' Builds the list "Doe, Jane Q, Roe, Ann" from successive FAU
                                ' lines.
                                sAU1 = sAU1 & ", " & sAU  'sAU1 trailing with tab
                            End If
                        Else
                            sMyLog = "too many authors for " & sST
                        End If

                    Case "VI"
                        sVO = Regex.Match(sMatch, "^VI  - (.*)").Groups(1).Value

                    Case "PG"
                        sPages = Regex.Match(sMatch, "^PG  - (.*)").Groups(1).Value

                    Case "TA"
                        sTA = Regex.Match(sMatch, "^TA  - (.*)").Groups(1).Value

                    Case "JT"
                        sJN = Regex.Match(sMatch, "^JT  - (.*)").Groups(1).Value
                    Case "SO"
                        sSO = Regex.Match(sMatch, "^SO  - (.*)").Groups(1).Value 'trailing with tab

                    Case "TI"
                        sTI = Regex.Match(sMatch, "^TI  - (.*)").Groups(1).Value 'trailing with tab
                        'also fix capitalization
                        'convert html
                        HTML2Txt(sTI)
                        ' An all-capitals title keeps its first character and lowercases the rest,
                        ' so "GENE THERAPY." becomes "Gene therapy.".
                        If Not Regex.IsMatch(sTI, "[a-z]") Then
                            sTI = Mid(sTI, 1, 1) & Mid(sTI, 2, Len(sTI) - 1).ToLower
                        End If
                        'remove period at end
                        sTIshort = Regex.Match(sTI, "(.*?)\.?\z").Groups(1).Value

                    Case "PST"
                        ' "aheadofprint" here changes the source text in fOUTPUT and the volume
                        ' and pages in AddRef.
                        sPST = Regex.Match(sMatch, "^PST - (.*)").Groups(1).Value 'trailing with tab

                    Case "PMID"
                        ' Only digits are kept; a non-empty PMID is what lets the next blank line
                        ' close the record.
                        sPMID = Regex.Match(sMatch, "^PMID- (\d+)").Groups(1).Value 'trailing with tab

                    Case "AB"
                        sAB = Regex.Match(sMatch, "^AB  - (.*)").Groups(1).Value 'trailing with tab
                        'convert html
                        HTML2Txt(sAB)

                End Select
            Next

            ' Concatenation of every closed record, each ending in an RTF paragraph break.
            Return (sOutput)

        Catch ex As Exception

            sMyLog = "OneCriteria"
            Return ("")

        End Try

    End Function

    ''' <summary>
    ''' Builds the reference key "[YR surname] title" and writes a MedCite tagged string into
    ''' sRefs(nIndex), so nIndex must be a slot from 0 to 1000. An empty first author becomes
    ''' "NoAuthors", and "Doe, Jane Q" is cut to "Doe" at the first comma or space.
    ''' </summary>
    Public Function AddRef(ByRef sAU1 As String, ByRef sYR As String, ByRef sAUs() As String, ByRef nAU As Integer, _
    Optional ByRef sTI As String = "", Optional ByRef sJN As String = "", Optional ByRef sVO As String = "", _
    Optional ByRef sPG As String = "", Optional ByRef sPMID As String = "", Optional ByRef sAbstract As String = "", _
    Optional ByRef sPST As String = "", Optional ByRef nIndex As Integer = -2, Optional ByRef sNotes As String = "", _
    Optional ByRef sHead As String = "", Optional ByVal bForceUpdate As Boolean = False) As String

        Try
            Dim oApp As Word.Application
            Dim oDoc As Word.Document

            oApp = Globals.ThisAddIn.Application
            oDoc = oApp.ActiveDocument

            If sAU1 = "" Then sAU1 = "NoAuthors"
            If Regex.IsMatch(sAU1, " ") Then sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value

            Dim sFirst As String = "", sLast As String = ""

            'first author index is 0 if the array uses it
            Dim nStart As Integer = 1
            ' Callers that fill slot 0 have it included; OneCriteria leaves it empty, so the loop
            ' starts at 1.
            If sAUs(0) <> "" Then nStart = 0

            'process nAUS
            For I = nStart To nAU
                ' "Doe, Jane Quinn" splits at the comma, and first names are cut to capitals: "J
                ' Q", then "J. Q. ". A form without a comma such as "Doe JQ" splits at the first
                ' space, and "JQ" becomes "J. Q. ".
                If Regex.IsMatch(sAUs(I), ",") Then
                    sFirst = Regex.Match(sAUs(I), "(.*?),").Groups(1).Value
                    sLast = Regex.Match(sAUs(I), ", ?(.*)").Groups(1).Value
                    sLast = Regex.Replace(sLast, "([A-Z])[a-z]*", "$1")
                    sLast = Regex.Replace(sLast, "([A-Z])\.? ?", "$1. ")
                Else
                    sFirst = Regex.Match(sAUs(I), "(.*?),? ").Groups(1).Value
                    sLast = Regex.Match(sAUs(I), ".*? (.*)").Groups(1).Value
                    sLast = Regex.Replace(sLast, "([A-Z])\.? ?", "$1. ")
                End If
                ' Only the surname part is passed through HTML entity conversion.
                HTML2Txt(sFirst)
                'convert html

                sAUs(I) = sFirst & ", " & RTrim(sLast)

            Next

            'process authors
            Dim sAuthorString As String = ""
            ' Gives "<AU>Doe, J. Q.</AU><AU>Roe, A.</AU>" in author order.
            For J = nStart To nAU
                sAuthorString = sAuthorString & "<AU>" & sAUs(J) & "</AU>"
            Next

            'write reference to array
            If sPST = "aheadofprint" Then
                sVO = "In Press"
                sPG = "Online"
            End If
            ' Setting the function name returns this text at Exit Function, for example "[YR Doe]
            ' Title".
            AddRef = "[" & sYR & " " & sAU1 & "] " & sTI
            sRefs(nIndex) = _
            "<MedCite><AU1>" & sAU1 & "</AU1><YR>" & sYR & "</YR><AUS>" & sAuthorString & "</AUS><TI>" & sTI _
            & "</TI><JN>" & sJN & "</JN><PG>" & sPG & "</PG><PMID>" & sPMID & "</PMID><VO>" & sVO + "</VO>" _
            + "<Notes>" + sNotes + "</Notes><Head>" + sHead + "</Head></MedCite>"
            Exit Function

        Catch ex As Exception
            sMyLog = "error..AddRef"
            Return ("")
        End Try

    End Function

    ''' <summary>
    ''' Turns the template in cmbOutput into RTF for one record. For example, "bAU1
    ''' bYR|**Abstract**|AB" becomes "\b {AU1} \b0 \b {YR} \b0 \par0 **{A}bstract** \par0 {AB}"
    ''' before values go in. Runs of capitals get braces, a lowercase b or i before a brace makes
    ''' that field bold or italic, | makes a paragraph and &gt; makes a tab. Plain capitals such as
    ''' {A} still show as letters, because braces only group text in RTF. Only AU1, AU, AB, PMID,
    ''' YR, SO, TI, JN, VO and PG are filled in; other codes stay as text.
    ''' </summary>
    Public Function fOUTPUT(ByRef sAU1 As String, ByRef sAU As String, ByRef sTI As String, ByRef sAB As String, _
    ByRef sSO As String, ByRef sPST As String, ByRef sPMID As String, ByRef sYR As String, _
    ByRef sJN As String, ByRef sVO As String, ByRef sPG As String) As String
        'implement pubmed output format
        'first remove extra stuff from pubmed results

        If sPST = "aheadofprint" Then sSO = sSO & " (online-in press)"

        'process pubmed format
        'is in cmbOutput.Text
        'bAU1 bYR|***|AB;bFAU: {FAU}|bJN: {JN}|bAbstract: {AB}|bPMID: {PMID}|{TI}

        Dim sTemp As String = cmbOutput.Text

        ' just add {} around abbrevs in caps
        sTemp = Regex.Replace(sTemp, "([A-Z0-9]+)", "{$1}")

        'the ones with {} immediately after (lowercase format char tags have no curly braces
        '   bAU1 bYR becomes bold 1st author, italic year; where bYR becomes *YR*
        sTemp = Regex.Replace(sTemp, "(?<F>[a-z])({.*?})", "\${F} $1 \${F}0")

        'line break character
        sTemp = Regex.Replace(sTemp, "\|", vbCrLF)

        'tab character
        sTemp = Regex.Replace(sTemp, ">", " \tab0")

        'replace terms with values

        sTemp = Regex.Replace(sTemp, "{AU1}", sAU1)
        ' Values go in only after the brace and format passes, so capitals, "|" and ">" inside a
        ' title or abstract are not treated as template codes.
        sTemp = Regex.Replace(sTemp, "{AU}", sAU)
        sTemp = Regex.Replace(sTemp, "{AB}", sAB)
        sTemp = Regex.Replace(sTemp, "{PMID}", sPMID)
        sTemp = Regex.Replace(sTemp, "{YR}", sYR)
        sTemp = Regex.Replace(sTemp, "{SO}", sSO)
        sTemp = Regex.Replace(sTemp, "{TI}", sTI)
        sTemp = Regex.Replace(sTemp, "{JN}", sJN)
        sTemp = Regex.Replace(sTemp, "{VO}", sVO)
        sTemp = Regex.Replace(sTemp, "{PG}", sPG)

        fOUTPUT = sTemp

    End Function

    ''' <summary>
    ''' The backtick key adds "|" and the selected output text to the term, so the selection becomes
    ''' a separate search on the next run. The keystroke is replaced by a null character.
    ''' </summary>
    Private Sub rtbOutput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles rtbOutput.KeyPress
        'add text to pubmed search box
        If e.KeyChar = "`"c Then 'tilde key
            tbSearchTerm.Text = tbSearchTerm.Text & "|" & rtbOutput.SelectedText
            e.KeyChar = Chr(0)
        End If

    End Sub

    ''' <summary>
    ''' Rewrites every \fs size in the current RTF, so \fs20 becomes \fs24 when the box is set to
    ''' 24, and reloads the text.
    ''' </summary>
    Private Sub nudFontSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudFontSize.ValueChanged
        Dim sRTB As String = rtbOutput.Rtf
        Dim nFontSize As Decimal = nudFontSize.Value
        sRTB = Regex.Replace(sRTB, "\\fs\d+", "\fs" & nFontSize)
        rtbOutput.Rtf = sRTB
    End Sub

    ''' <summary>
    ''' Enter runs the search. Ctrl with a letter (or D1, the 1 key) appends a PubMed field tag
    ''' through AppendSearchTerm. Ctrl+Q inserts ("") and puts the caret between the quotes. Ctrl+Z
    ''' drops the last " AND term[tag]" part, so "doe jd[au] AND cancer[ti]" gives "doe jd[au]", and
    ''' a term without such a part is cleared.
    ''' </summary>
    Private Sub tbSearchTerm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSearchTerm.KeyDown
        ' Stays True for every mapped key, so KeyPress discards the character; only unmapped keys
        ' reset it.
        bHandled = True
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            btnFindAbstract_Click(sender, New System.EventArgs)
        Else
            ' The masked modifier value is non-zero while Ctrl is held, which makes it True.
            If (e.KeyCode = Keys.D Or e.KeyCode = Keys.Y) And (Control.ModifierKeys And Keys.Control) Then
                AppendSearchTerm("[PDAT]")
            ElseIf (e.KeyCode = Keys.P) And (Control.ModifierKeys And Keys.Control) Then
                AppendSearchTerm("[PG]")
            ElseIf (e.KeyCode = Keys.A) And (Control.ModifierKeys And Keys.Control) Then
                AppendSearchTerm("[AU]")
            ElseIf (e.KeyCode = Keys.T) And (Control.ModifierKeys And Keys.Control) Then
                AppendSearchTerm("[TI]")
            ElseIf (e.KeyCode = Keys.Q) And (Control.ModifierKeys And Keys.Control) Then
                tbSearchTerm.SelectedText = "("""")"
                tbSearchTerm.SelectionStart = tbSearchTerm.SelectionStart - 2
            ElseIf (e.KeyCode = Keys.Z) And (Control.ModifierKeys And Keys.Control) Then
                tbSearchTerm.Text = Regex.Match(tbSearchTerm.Text, "(.*) AND .*?\[.*?\]").Groups(1).Value
            ElseIf (e.KeyCode = Keys.V) And (Control.ModifierKeys And Keys.Control) Then
                AppendSearchTerm("[Volume]")
            ElseIf (e.KeyCode = Keys.X) And (Control.ModifierKeys And Keys.Control) Then
                tbSearchTerm.Clear()
            ElseIf (e.KeyCode = Keys.D1) And (Control.ModifierKeys And Keys.Control) Then
                AppendSearchTerm("[First Author]")
            ElseIf (e.KeyCode = Keys.J) And (Control.ModifierKeys And Keys.Control) Then
                AppendSearchTerm("[Journal]")
            Else
                bHandled = False
            End If
        End If

    End Sub

    Private Sub tbSearchTerm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbSearchTerm.KeyPress
        e.Handled = bHandled

    End Sub

    ''' <summary>
    ''' Adds a field tag, after " AND " when the box has text, and moves the caret back by the tag's
    ''' length. The caret then sits just before the tag, so the user types the value in front of it:
    ''' "cancer" becomes "cancer AND |[TI]", where "|" marks the caret.
    ''' </summary>
    Public Sub AppendSearchTerm(ByRef sText As String)

        Dim nLength As Integer
        nLength = Len(sText)
        If tbSearchTerm.TextLength = 0 Then
            tbSearchTerm.AppendText(sText)
            tbSearchTerm.SelectionStart = tbSearchTerm.SelectionStart - nLength
        Else
            tbSearchTerm.SelectionStart = tbSearchTerm.TextLength
            tbSearchTerm.AppendText(" AND " & sText)
            tbSearchTerm.SelectionStart = tbSearchTerm.SelectionStart - nLength
        End If
    End Sub

    ''' <summary>
    ''' Saved templates are separated by "/", so a template cannot contain one; Split always returns
    ''' at least one item, and the first is selected.
    ''' </summary>
    Private Sub Pubmed_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sOutputFormats As String
        Dim oList() As String

        sOutputFormats = My.Settings.PubmedFormats.ToString
        oList = Regex.Split(sOutputFormats, "/")

        For Each element As String In oList
            cmbOutput.Items.Add(element)
        Next
        cmbOutput.Text = cmbOutput.Items(0)

    End Sub

    ''' <summary>
    ''' On OK the edited list is saved and the combo items are rebuilt; the current template text is
    ''' left as it was.
    ''' </summary>
    Private Sub btnEditFormatList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditFormatList.Click
        Dim oForm As New FormatList

        oForm.sList = My.Settings.PubmedFormats

        If oForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            My.Settings.PubmedFormats = oForm.sList
            My.Settings.Save()

            'update list
            cmbOutput.Items.Clear()
            Dim oList() As String

            oList = Regex.Split(oForm.sList, "/")

            For Each element As String In oList
                cmbOutput.Items.Add(element)
            Next
        End If

        oForm.Dispose()

    End Sub

    ''' <summary>
    ''' Changing the template re-runs the current search so the output shows the new layout.
    ''' </summary>
    Private Sub cmbOutput_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOutput.SelectedIndexChanged
        If tbSearchTerm.Text <> "" Then btnFindAbstract_Click(sender, New System.EventArgs)

    End Sub

    Private Sub btnClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbClipboard.Click
        'take terms in clipboard for entrez use
        tbSearchTerm.Text = Regex.Replace(Windows.Forms.Clipboard.GetText, "\r|\n", " ")
        tsbHere.PerformClick()

    End Sub

    ''' <summary>
    ''' Sends the Word selection through the clipboard, replacing its contents, and searches for it.
    ''' </summary>
    Private Sub btnSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSelection.Click
        'copy selected pasaage to clipboard for pubmed search
        Dim oApp As Word.Application
        Dim oDoc As Word.Document

        oApp = Globals.ThisAddIn.Application
        oDoc = oApp.ActiveDocument

        Dim sTextSelected As String = ""

        oApp.Selection.Copy()


        sTextSelected = Windows.Forms.Clipboard.GetText()

        tbSearchTerm.Text = sTextSelected
        tsbHere.PerformClick()

    End Sub

    ''' <summary>
    ''' Matches "&amp;" plus word characters with an optional ";", and HtmlEntityEvaluator replaces
    ''' only the five entities it lists, so "a &amp;lt; b" becomes "a &lt; b".
    ''' </summary>
    Public Sub HTML2Txt(ByRef sText As String)
        'convert html chars to txt
        'global function
        sText = Regex.Replace(sText, "(&\w+;?)", AddressOf HtmlEntityEvaluator)

    End Sub
    ''' <summary>
    ''' Unlisted entities, and listed ones without their semicolon such as "&amp;gt", are returned
    ''' unchanged.
    ''' </summary>
    Private Function HtmlEntityEvaluator(ByVal m As Match) As String
        'function for HTML2txt
        Dim sTemp As String
        sTemp = m.Groups(0).Value
        Select Case sTemp
            Case "&gt;"
                Return (">")
            Case "&lt;"
                Return ("<")
            Case "&ndash;"
                Return ("-")
            Case "&mdash;"
                Return ("--")
            Case "&quot;"
                Return (Chr(34))
            Case Else
                Return (m.Groups(0).Value)
        End Select
    End Function

    ''' <summary>
    ''' Each label's Tag holds its template code, which is added with any bold or italic prefix.
    ''' </summary>
    Private Sub lbl1stAuthor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles lbl1stAuthor.Click, lblAuthors.Click, lblTitle.Click, lblAbstract.Click, lblYr.Click, lblSource.Click, lblLine.Click, lblPMID.Click
        'append tag to cmbBoutput.text
        AppendCmbOutput(CStr(sender.tag))

    End Sub

    ''' <summary>
    ''' An OrangeRed background marks an active toggle, and bold takes priority over italic. Both
    ''' toggles reset after one use, and codes are joined with spaces.
    ''' </summary>
    Public Sub AppendCmbOutput(ByRef sText As String)
        'bPM
        If lblBold.BackColor = Drawing.Color.OrangeRed Then
            sText = "b" & sText
        ElseIf lblItalic.BackColor = Drawing.Color.OrangeRed Then
            sText = "i" & sText
        End If

        lblBold.BackColor = Drawing.Color.Transparent
        lblItalic.BackColor = Drawing.Color.Transparent

        If cmbOutput.Text = "" Then
            cmbOutput.Text = sText
        Else
            cmbOutput.Text = cmbOutput.Text & " " & sText
        End If
    End Sub

    ''' <summary>
    ''' Highlights a field label only while the mouse is down; lblBold and lblItalic are not listed,
    ''' so their highlight stays on as a toggle.
    ''' </summary>
    Private Sub lbl1stAuthor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles lbl1stAuthor.MouseDown, lblAuthors.MouseDown, lblTitle.MouseDown, lblAbstract.MouseDown, lblYr.MouseDown, _
    lblSource.MouseDown, lblLine.MouseDown, lblCV.MouseDown, lblCV.MouseDown, lblClear.MouseDown, lblPMID.MouseDown

        Try
            sender.backcolor = Drawing.Color.OrangeRed
        Catch ex As Exception
            Globals.ThisAddIn.MyLog = "Error...lbl1stAuthor_MouseDown"

        End Try
    End Sub

    Private Sub lbl1stAuthor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles lbl1stAuthor.MouseUp, lblAuthors.MouseUp, lblTitle.MouseUp, lblAbstract.MouseUp, lblYr.MouseUp, _
    lblSource.MouseUp, lblLine.MouseUp, lblCV.MouseUp, lblCV.MouseUp, lblClear.MouseUp, lblPMID.MouseUp

        Try
            sender.backcolor = Drawing.Color.Transparent
        Catch ex As Exception
            Globals.ThisAddIn.MyLog = "Error...lbl1stAuthor_MouseUp"

        End Try

    End Sub

    ''' <summary>
    ''' Plain template with all authors, title, TA abbreviation, volume, year and pages, and no
    ''' bold, italic or line breaks.
    ''' </summary>
    Private Sub lblCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCV.Click
        cmbOutput.Text = "AU TI JN VO YR PG"
    End Sub

    Private Sub lblClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblClear.Click
        cmbOutput.Text = ""
    End Sub

    ''' <summary>
    ''' Each press flips the highlight; AppendCmbOutput reads it and clears it.
    ''' </summary>
    Private Sub lblBold_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblBold.MouseDown, lblItalic.MouseDown
        If CType(sender.backcolor, Drawing.Color) = Drawing.Color.OrangeRed Then
            sender.backcolor = Drawing.Color.Transparent
        Else
            sender.backcolor = Drawing.Color.OrangeRed
        End If
    End Sub

    Private Sub TimerPubmed3perS_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPubmed3perS.Tick
        bPubmedGreen = True

    End Sub

    ''' <summary>
    ''' Sleeps in 100 ms steps until at least 340 ms have passed since the last request, so the
    ''' limit is about three requests a second. If the last request was 150 ms ago, it sleeps twice
    ''' (250 ms, then 350 ms) before returning.
    ''' </summary>
    Public Sub LoopTillPubmedGreen()
        'if last call for pubmed was made
        'from here pubmed can be called without restriction
        If TimerPubmed3perS.Enabled Then
            Do Until Now.Subtract(timeLastPubmedCall).TotalMilliseconds >= 340
                Thread.Sleep(100)
            Loop
        End If


    End Sub

End Class
