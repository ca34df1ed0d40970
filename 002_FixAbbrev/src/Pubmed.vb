' Runs PubMed searches from a Word add-in pane and turns the MEDLINE text that comes back into
' formatted RTF, which is shown in the pane or pasted at the end of the active document. GetPubmed
' splits the search term on "|" and passes each part to OneCriteria. OneCriteria downloads one
' result page and parses its tagged lines into fields. For each record it calls fOUTPUT for the
' display text and AddRef to store a tagged citation in sRefs at slot nRefs. Clicking field labels
' builds the output template in cmbOutput, key shortcuts build the search term, and a timer with
' the time of the last call spaces out requests.
Imports Microsoft.Office.Interop.Word
Imports Word = Microsoft.Office.Interop.Word
Imports System.Net
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Public Class Pubmed

    ''' <summary>
    ''' Holds one &lt;MedCite&gt; string per parsed record, written by AddRef at the index it is
    ''' given; OneCriteria never fills slot 0.
    ''' </summary>
    Public sRefs(1000) As String
    ''' <summary>
    ''' Running count of records parsed in the current search; OneCriteria passes it to AddRef as
    ''' the slot number.
    ''' </summary>
    Public nRefs As Integer
    Public sRefsText(1000) As String
    Public Event sSTChanged As EventHandler
    Public bInternalChange As Boolean = True
    ''' <summary>
    ''' Matches the signature of Globals.ThisAddIn.MyLogSub so that sMyLog can hand it to Invoke.
    ''' </summary>
    Delegate Sub oMyLog(ByRef sRef As String)

    Dim ooMyLog As oMyLog
    ''' <summary>
    ''' Writes a line to the activity log; Invoke runs it on the pane's thread, so workers can use it.
    ''' </summary>
    Public WriteOnly Property sMyLog() As String
        Set(ByVal value As String)
            ooMyLog = AddressOf Globals.ThisAddIn.MyLogSub
            Me.Invoke(ooMyLog, value)
        End Set
    End Property
    Dim sSearchTerm As String = "doe j[au]"
    ''' <summary>
    ''' Default for tbDispMax and sent as the dispmax query value; GetPubmed keeps it in step with
    ''' the box.
    ''' </summary>
    Dim sDispMax As String = "3"
    Dim sReport As String = "Abstract"

    ''' <summary>
    ''' These shadow the VB constants of the same names inside this class, so every vbTab or vbCrLF
    ''' here adds an RTF control word rather than a tab or line break, and text built with them
    ''' reads correctly only once it is wrapped in an {\rtf1 ...} group.
    ''' </summary>
    Public vbTab As String = " \tab0 "
    Public vbCrLF As String = " \par0 "

    Dim bHandled As Boolean = False
    Public bPubmedGreen As Boolean = True
    ''' <summary>
    ''' Set at each web call; LoopTillPubmedGreen measures the gap from it.
    ''' </summary>
    Public timeLastPubmedCall As Date

    ''' <summary>
    ''' Setting this runs a search: the event carries the new string as its sender, which
    ''' sToSearch_changed receives as sST.
    ''' </summary>
    Public WriteOnly Property sST() As String
        Set(ByVal sString As String)
            RaiseEvent sSTChanged(sString, New EventArgs)
        End Set
    End Property
    Private Sub sToSearch_changed(ByVal sST As String, ByVal e As EventArgs) Handles Me.sSTChanged
        'The following code executes when the property value of sST Changes. 
        tbSearchTerm.Text = sST
        ' Fixed template that shows the bold first author and year, then a line with the word
        ' Abstract, then the abstract (see fOUTPUT).
        cmbOutput.Text = "bAU1 bYR|**Abstract**|AB"
        tsbHere.PerformClick()
    End Sub

    Private Sub btnFindAbstract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbHere.Click
        Dim sText As String = GetPubmed()

        ' RTF counts \fs in half-points, so a font size box value of 20 gives 10 pt text.
        sText = "{\rtf1\ansi\fs" & nudFontSize.Value & " " & sText & "}"
        rtbOutput.Rtf = sText
    End Sub

    Private Sub Pubmed_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim nHeight As Integer = Me.Height
        ' Above 300 pixels the output box grows with the pane and stays 225 pixels shorter than
        ' it; below that it keeps its last height.
        If nHeight > 300 Then
            rtbOutput.Height = nHeight - 225
        End If
        ' Keeps this toolbar button 120 pixels from the right edge.
        tsbPubmed.Left = Me.Width - 120
    End Sub

    Private Sub tsbDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDocument.Click
        Dim myApp As Word.Application = Globals.ThisAddIn.Application
        Dim myDoc As Word.Document = myApp.ActiveDocument
        If IsNothing(myDoc) Then Exit Sub

        ' The leading RTF paragraph mark starts the pasted text on its own line.
        Dim sText As String = vbCrLF & GetPubmed()

        ' Pasted text always uses size 18 half-points (9 pt), whatever the font box shows.
        sText = "{\rtf1\ansi\fs18 " & sText & "}"
        ' Pasting through the clipboard lets Word read the RTF; whatever the user had on the
        ' clipboard is replaced.
        Clipboard.SetData("Rich Text Format", sText)

        ' Moves to the end of the whole document so the result is appended after all existing
        ' text.
        myApp.Selection.EndKey(Unit:=WdUnits.wdStory)
        myApp.Selection.InsertParagraph()
        myApp.Selection.Paste()

    End Sub

    ''' <summary>
    ''' Runs the search in tbSearchTerm and returns RTF body text, without the outer rtf group,
    ''' starting with a "found: N" line. It returns an empty string when Word has no active
    ''' document.
    ''' </summary>
    Public Function GetPubmed() As String
        Dim myApp As Word.Application = Globals.ThisAddIn.Application
        Dim myDoc As Word.Document = myApp.ActiveDocument
        If IsNothing(myDoc) Then Return ""

        Dim bCV As Boolean = False
        If sReport = "CV" Then bCV = True : sReport = "docsum"

        ' An empty box is refilled with the last used count; otherwise the typed count is kept for
        ' next time.
        If tbDispMax.Text = "" Then
            tbDispMax.Text = sDispMax
        Else
            sDispMax = tbDispMax.Text
        End If
        Dim sST As String = tbSearchTerm.Text
        Dim sText As String = ""
        Dim nCount As Integer = 0
        Dim nIndex As Integer = 0
        ' Restarting at 0 makes each search overwrite sRefs from slot 1.
        nRefs = 0
        ' Parts split on "|" are searched one at a time and their counts summed: "x[au]|y[au]"
        ' with 3 and 2 hits gives "found: 5" followed by both lists.
        If InStr(sST, "|") Then
            Dim sWords() As String = Regex.Split(sST, "\|")
            For Each sWord As String In sWords
                nCount = 0
                sText = sText & OneCriteria(sWord, nCount)
                nIndex += nCount
            Next
            sText = "found: " & Format(nIndex) & vbCrLF _
                & sText
        Else
            sText = OneCriteria(sST, nCount)
            sText = "found: " & Format(nCount) & vbCrLF _
                & sText
        End If
        Return sText

    End Function
    ''' <summary>
    ''' Fetches one result page for one term, parses its MEDLINE lines and returns the formatted
    ''' records, adding each record to nCount and storing it through AddRef. A failed download shows
    ''' a message and returns an empty string, so the other "|" parts still run; any other error is
    ''' logged and also yields an empty string.
    ''' </summary>
    Function OneCriteria(ByRef sST As String, ByRef nCount As Integer) As String
        Try
            ' report=medline and format=text ask for the tagged MEDLINE listing that the parser
            ' below reads.
            Dim sWebpage As String = "http://www.ncbi.nlm.nih.gov/pubmed?term=" & sST & "&report=medline&format=text&dispmax=" & sDispMax & "&email=" & Globals.ThisAddIn.UniqueID
            Dim sInput As String
            Try
                Dim request As WebRequest = WebRequest.Create(sWebpage)
                ' WebTimeOut is read as seconds: a setting of "2.5" gives a 2500 ms timeout, and
                ' Int drops any fraction of a millisecond.
                request.Timeout = CInt(Int(Val(My.Settings.WebTimeOut) * 1000))
                Dim response As WebResponse = request.GetResponse()
                ' Once the timer has been started, this waits until at least 340 ms have passed
                ' since the previous call; the time of this call is then recorded for the next
                ' one.
                LoopTillPubmedGreen()
                TimerPubmed3perS.Start()
                timeLastPubmedCall = Now
                Dim reader As New StreamReader(response.GetResponseStream())
                bPubmedGreen = False
                sInput = reader.ReadToEnd()
            Catch
                MsgBox("Prolem retreiving pubmed")
                Return ""
            End Try
            ''Pubmed resultsMedline
            sInput = Regex.Replace(sInput, "\n      ", " ")
            ' Keeps only the text between the first <pre> and the last </pre>; when there is none,
            ' the result is empty and no records are parsed.
            sInput = Regex.Match(sInput, "<pre>(.*)</pre>", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value

            Dim sLines() As String = Regex.Split(sInput, "\n")
            Dim sPMID As String = ""
            Dim sAU1 As String = ""
            ' Slot 0 is never filled here, so AddRef starts its author loop at 1.
            Dim sAUs(50) As String
            Dim sAUlist As String = ""
            Dim nAU As Integer = 0
            Dim sSO As String = ""
            Dim sPST As String = ""
            Dim sVO As String = ""
            Dim sPG As String = ""
            Dim sJN As String = ""
            Dim sTA As String = ""
            Dim sVCV As String = ""
            Dim sLastName As String = ""
            Dim sTI As String = ""
            Dim sAB As String = ""
            Dim sYY As String = ""
            Dim sText As String = ""
            For Each sLine As String In sLines
                ' The tag is the run of word characters at the start: "PMID- 123" gives "PMID" and
                ' "AB  - text" gives "AB", while a blank line or one starting with a space gives
                ' "".
                Dim sTag As String = Regex.Match(sLine, "(^\w+)").Groups(1).Value
                Select Case sTag
                    Case ""
                        ' A line with no tag, such as the blank line between MEDLINE records,
                        ' closes the record gathered so far; nothing is written until such a line
                        ' arrives after a PMID.
                        If sPMID <> "" Then
                            nRefs += 1
                            ' nRefs starts at 0 once per search, in GetPubmed. The cap of 1000 matches
                            ' sRefs, whose slots run 0 to 1000. Records fill slots 1 and up.
                            If nRefs > 1000 Then MsgBox("Restart") : Return "error"

                            nCount += 1

                            ' fOUTPUT runs before AddRef, which shortens sAU1 through ByRef, so
                            ' the display still sees the full first-author name.
                            sText = sText & fOUTPUT(sAU1, sAUlist, sTI, sAB, sSO, sPST, sPMID, sYY, sTA, sVO, sPG) & vbCrLF

                            ' sTA fills AddRef's sJN slot, so the stored JN tag holds the TA
                            ' value; AddRef stores the record in sRefs(nRefs).
                            Dim sRefLine As String = AddRef(sAU1, sYY, sAUs, nAU, sTI, sTA, sVO, sPG, sPMID, sAB, sPST, nRefs) & "(" & nRefs & ")" & vbCrLF

                            sPMID = ""
                            sAU1 = ""
                            sSO = ""
                            sAUlist = ""
                            nAU = 0
                            sTI = ""
                            sAB = ""
                            sPST = "" : sVO = "" : sPG = ""
                        End If
                    Case "DP"
                        ' Takes the leading digits of the date: "DP  - 2010 Mar 5" gives "2010".
                        sYY = Regex.Match(sLine, "^DP  - (\d+)").Groups(1).Value
                    Case "FAU"
                        ' At most 49 authors are kept, in sAUs(1) to sAUs(49); any later ones only
                        ' add a log line.
                        If nAU < 49 Then
                            ' "FAU - Doe, John A" gives "Doe, John A"; the first one seen becomes
                            ' sAU1, and the others are joined onto sAUlist with ", ".
                            Dim sTemp As String = Regex.Match(sLine, "^FAU - (.*)").Groups(1).Value
                            Dim sLast As String = Regex.Match(sTemp, "(.*),").Groups(1).Value
                            nAU += 1
                            sAUs(nAU) = sTemp
                            If sAU1 = "" Then
                                sAU1 = sTemp
                                sAUlist = sAU1
                                sLastName = Regex.Replace(sLast, " ", "")
                            Else
                                sAUlist = sAUlist & ", " & sTemp
                            End If
                        Else
                            sMyLog = "too many authors for " & sST
                        End If
                    Case "VI"
                        sVO = Regex.Match(sLine, "^VI  - (.*)").Groups(1).Value
                    Case "PG"
                        sPG = Regex.Match(sLine, "^PG  - (.*)").Groups(1).Value
                    Case "TA"
                        sTA = Regex.Match(sLine, "^TA  - (.*)").Groups(1).Value
                    Case "JT"
                        sJN = Regex.Match(sLine, "^JT  - (.*)").Groups(1).Value
                    Case "SO"
                        sSO = Regex.Match(sLine, "^SO  - (.*)").Groups(1).Value
                    Case "TI"
                        sTI = Regex.Match(sLine, "^TI  - (.*)").Groups(1).Value
                        ' Entities such as &lt; in the title are turned back into characters
                        ' before the case check.
                        HTML2Txt(sTI)
                        ' A title with no lower-case letter is put into sentence case: "GENE
                        ' THERAPY." becomes "Gene therapy.".
                        If Not Regex.IsMatch(sTI, "[a-z]") Then
                            sTI = Mid(sTI, 1, 1) & Mid(sTI, 2, Len(sTI) - 1).ToLower
                        End If
                        sVCV = Regex.Match(sTI, "(.*?)\.?\z").Groups(1).Value
                    Case "PST"
                        sPST = Regex.Match(sLine, "^PST - (.*)").Groups(1).Value
                    Case "PMID"
                        ' Only the digits are kept, and a non-empty sPMID is what lets the next
                        ' untagged line close the record.
                        sPMID = Regex.Match(sLine, "^PMID- (\d+)").Groups(1).Value
                    Case "AB"
                        sAB = Regex.Match(sLine, "^AB  - (.*)").Groups(1).Value
                        HTML2Txt(sAB)

                End Select

            Next
            Return sText

        Catch ex As Exception
            sMyLog = "OneCriteria"
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Normalizes a record's names and stores them as one &lt;MedCite&gt; tagged string in
    ''' sRefs(nIndex), returning a short "[year first-author] title" label. sAU1 and the sAUs
    ''' entries are rewritten in place through ByRef. nIndex must lie within sRefs (0 to 1000); with
    ''' the default of -2 the store fails, and the Catch logs and returns an empty string.
    ''' </summary>
    Public Function AddRef(ByRef sAU1 As String, ByRef sYR As String, ByRef sAUs() As String, ByRef nAU As Integer, _
                           Optional ByRef sTI As String = "", Optional ByRef sJN As String = "", Optional ByRef sVO As String = "", Optional ByRef sPG As String = "", _
                           Optional ByRef sPMID As String = "", Optional ByRef sAbstract As String = "", _
                           Optional ByRef sPST As String = "", Optional ByRef nIndex As Integer = -2, _
                           Optional ByRef sNotes As String = "", Optional ByRef sHead As String = "", _
                           Optional ByVal bForceUpdate As Boolean = False) As String
        Try
            Dim myApp As Word.Application = Globals.ThisAddIn.Application
            Dim myDoc As Word.Document = myApp.ActiveDocument


            If sAU1 = "" Then sAU1 = "NoAuthors"

            ' A full name is cut to the surname: "Doe, John A" gives "Doe".
            If Regex.IsMatch(sAU1, " ") Then sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value

            Dim sFirstName As String = ""
            Dim sAU As String = ""
            Dim nStart As Integer = 1
            ' Slot 0 is used only when the caller filled it.
            If sAUs(0) <> "" Then nStart = 0
            For i As Integer = nStart To nAU
                ' With a comma, given names become initials: "Doe, John A" splits into "Doe" and
                ' "John A", then "J A" and "J. A. ", and is stored as "Doe, J. A.". Without a
                ' comma, the first word is the surname and the rest is only punctuated.
                If Regex.IsMatch(sAUs(i), ",") Then
                    sAU = Regex.Match(sAUs(i), "(.*?),").Groups(1).Value
                    sFirstName = Regex.Match(sAUs(i), ", ?(.*)").Groups(1).Value
                    sFirstName = Regex.Replace(sFirstName, "([A-Z])[a-z]*", "$1")
                    sFirstName = Regex.Replace(sFirstName, "([A-Z])\.? ?", "$1. ")
                Else
                    sAU = Regex.Match(sAUs(i), "(.*?),? ").Groups(1).Value
                    sFirstName = Regex.Match(sAUs(i), ".*? (.*)").Groups(1).Value
                    sFirstName = Regex.Replace(sFirstName, "([A-Z])\.? ?", "$1. ")
                End If
                HTML2Txt(sAU)
                sAUs(i) = sAU & ", " & RTrim(sFirstName)

            Next
            Dim sAUList As String = ""
            For i As Integer = nStart To nAU
                sAUList = sAUList & "<AU>" & sAUs(i) & "</AU>"
            Next
            ' Ahead-of-print records get "In Press" and "Online" in place of volume and pages, and
            ' through ByRef the caller's values change too.
            If sPST = "aheadofprint" Then
                sVO = "In Press"
                sPG = "Online"
            End If
            Dim sTemp As String = "[" & sYR & " " & sAU1 & "] " & sTI

            ' AUS holds one <AU> element per author; the abstract and PST values are not part of
            ' the stored string.
            sRefs(nIndex) = "<MedCite>" _
                    & "<AU1>" & sAU1 & "</AU1>" _
                    & "<YR>" & sYR & "</YR>" _
                    & "<AUS>" & sAUList & "</AUS>" _
                    & "<TI>" & sTI & "</TI>" _
                    & "<JN>" & sJN & "</JN>" _
                    & "<PG>" & sPG & "</PG>" _
                    & "<PMID>" & sPMID & "</PMID>" _
                    & "<VO>" & sVO & "</VO>" _
                    & "<Notes>" & sNotes & "</Notes>" _
                    & "<Head>" & sHead & "</Head></MedCite>"
            Return sTemp

        Catch ex As Exception
            sMyLog = "error..AddRef"
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Fills the template chosen in cmbOutput with one record's fields and returns RTF body text.
    ''' For example, "bAU1 bYR|**Abstract**|AB" becomes "b{AU1} b{YR}|**{A}bstract**|{AB}", then "\b
    ''' {AU1} \b0 \b {YR} \b0 \par0 **{A}bstract** \par0 {AB}", before the values are put in. The
    ''' leftover {A} is an RTF group, so the word still reads Abstract.
    ''' </summary>
    Function fOUTPUT(ByRef sAU1 As String, ByRef sAU As String, ByRef sTI As String, ByRef sAB As String, _
                            ByRef sSO As String, ByRef sPST As String, ByRef sPMID As String, ByRef sYR As String, _
                            ByRef sJN As String, ByRef sVO As String, ByRef sPG As String) As String
        ' sSO is ByRef, so the caller's value also gets the suffix.
        If sPST = "aheadofprint" Then sSO = sSO & " (online-in press)"
        Dim sformat As String = cmbOutput.Text
        ' Every run of capitals or digits in the template becomes a {NAME} placeholder.
        sformat = Regex.Replace(sformat, "([A-Z0-9]+)", "{$1}")
        ' A lower-case letter right before a placeholder becomes an RTF on/off pair around it, so
        ' b gives \b ... \b0 and i gives \i ... \i0.
        sformat = Regex.Replace(sformat, "(?<F>[a-z])({.*?})", "\${F} $1 \${F}0")
        sformat = Regex.Replace(sformat, "\|", vbCrLF)
        ' A ">" in the template stands for a tab.
        sformat = Regex.Replace(sformat, ">", " \tab0")
        ' The braces make each name match only a whole placeholder, so {AU} does not touch {AU1};
        ' placeholders not listed here stay as literal brace groups.
        sformat = Regex.Replace(sformat, "{AU1}", sAU1)
        sformat = Regex.Replace(sformat, "{AU}", sAU)
        sformat = Regex.Replace(sformat, "{AB}", sAB)
        sformat = Regex.Replace(sformat, "{PMID}", sPMID)
        sformat = Regex.Replace(sformat, "{YR}", sYR)
        sformat = Regex.Replace(sformat, "{SO}", sSO)
        sformat = Regex.Replace(sformat, "{TI}", sTI)
        sformat = Regex.Replace(sformat, "{JN}", sJN)
        sformat = Regex.Replace(sformat, "{VO}", sVO)
        sformat = Regex.Replace(sformat, "{PG}", sPG)
        Return sformat
    End Function
    Private Sub rtbOutput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles rtbOutput.KeyPress
        ' A backtick adds the selected output text to the term as another "|" part, and the
        ' backtick itself is not typed.
        If e.KeyChar = "`" Then
            tbSearchTerm.Text = tbSearchTerm.Text & "|" & rtbOutput.SelectedText
            e.KeyChar = ""
        End If
    End Sub

    Private Sub nudFontSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudFontSize.ValueChanged
        Dim sRtf As String = rtbOutput.Rtf
        Dim nFontSize As Decimal = nudFontSize.Value
        ' Rewrites every \fs size in the current RTF, so text already shown takes the new size
        ' without a new search.
        sRtf = Regex.Replace(sRtf, "\\fs\d+", "\fs" & nFontSize)
        rtbOutput.Rtf = sRtf
    End Sub
    Private Sub tbSearchTerm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSearchTerm.KeyDown
        ' KeyPress reads bHandled to swallow the character that follows a handled shortcut; the
        ' Else branch clears it for all other keys.
        bHandled = True
        If e.KeyCode = Keys.Enter Then
            ' Keeps the Enter key out of the box while the search runs.
            e.SuppressKeyPress = True
            btnFindAbstract_Click(sender, New EventArgs)
        ElseIf (e.KeyCode = Keys.D Or e.KeyCode = Keys.Y) AndAlso (Control.ModifierKeys And Keys.Control) Then
            AppendSearchTerm("[PDAT]")
        ElseIf (e.KeyCode = Keys.P) AndAlso (Control.ModifierKeys And Keys.Control) Then
            AppendSearchTerm("[PG]")
        ElseIf (e.KeyCode = Keys.A) AndAlso (Control.ModifierKeys And Keys.Control) Then
            AppendSearchTerm("[AU]")
        ElseIf (e.KeyCode = Keys.T) AndAlso (Control.ModifierKeys And Keys.Control) Then
            AppendSearchTerm("[TI]")
        ElseIf (e.KeyCode = Keys.Q) AndAlso (Control.ModifierKeys And Keys.Control) Then
            ' Inserts ("") and moves the caret back two places so it sits between the quotes.
            tbSearchTerm.SelectedText = "("""")"
            tbSearchTerm.SelectionStart -= 2
        ElseIf (e.KeyCode = Keys.Z) AndAlso (Control.ModifierKeys And Keys.Control) Then
            ' Drops the last " AND ...[tag]" part, so "x[au] AND 2010[PDAT]" becomes "x[au]"; with
            ' no " AND " part the box is emptied.
            tbSearchTerm.Text = Regex.Match(tbSearchTerm.Text, "(.*) AND .*?\[.*?\]").Groups(1).Value
        ElseIf (e.KeyCode = Keys.V) AndAlso (Control.ModifierKeys And Keys.Control) Then
            AppendSearchTerm("[Volume]")
        ElseIf (e.KeyCode = Keys.X) AndAlso (Control.ModifierKeys And Keys.Control) Then
            tbSearchTerm.Clear()
        ElseIf (e.KeyCode = Keys.D1) AndAlso (Control.ModifierKeys And Keys.Control) Then

            AppendSearchTerm("[First Author]")

        ElseIf (e.KeyCode = Keys.J) AndAlso (Control.ModifierKeys And Keys.Control) Then
            AppendSearchTerm("[Journal]")
        Else
            bHandled = False
        End If
    End Sub
    Private Sub tbSearchTerm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbSearchTerm.KeyPress
        e.Handled = bHandled
    End Sub
    ''' <summary>
    ''' Adds a field tag, joined by " AND " when the box has text, and leaves the caret just before
    ''' the tag so the value can be typed in front of it: "x" with "[AU]" becomes "x AND [AU]" with
    ''' the caret after "AND ".
    ''' </summary>
    Sub AppendSearchTerm(ByRef sText As String)
        Dim nLen As Integer = Len(sText)
        If tbSearchTerm.TextLength = 0 Then
            tbSearchTerm.AppendText(sText)
            tbSearchTerm.SelectionStart -= nLen
        Else
            tbSearchTerm.SelectionStart = tbSearchTerm.TextLength
            tbSearchTerm.AppendText(" AND " & sText)
            tbSearchTerm.SelectionStart -= nLen
        End If
    End Sub

    Private Sub Pubmed_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Formats are stored in one setting separated by "/", so a format cannot contain "/";
        ' Split always returns at least one item, so Items(0) exists.
        Dim sList As String = My.Settings.PubmedFormats.ToString
        Dim sTemp() As String = Regex.Split(sList, "/")
        Dim sLine As String
        For Each sLine In sTemp
            cmbOutput.Items.Add(sLine)
        Next
        cmbOutput.Text = cmbOutput.Items(0)

    End Sub

    Private Sub btnEditFormatList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditFormatList.Click
        Dim PubmedFormatEditor As New FormatList
        PubmedFormatEditor.sList = My.Settings.PubmedFormats

        ' The list is saved and reloaded only on OK, and the dialog is disposed either way.
        If PubmedFormatEditor.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            My.Settings.PubmedFormats = PubmedFormatEditor.sList
            My.Settings.Save()
            cmbOutput.Items.Clear()
            Dim sText As String = PubmedFormatEditor.sList
            Dim sTemp() As String = Regex.Split(sText, "/")
            For Each sLine As String In sTemp
                cmbOutput.Items.Add(sLine)
            Next
        End If
        PubmedFormatEditor.Dispose()
    End Sub

    Private Sub cmbOutput_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOutput.SelectedIndexChanged
        ' Each template change runs the search again, which means a new web request.
        If tbSearchTerm.Text <> "" Then btnFindAbstract_Click(sender, New EventArgs)
    End Sub

    Private Sub btnClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbClipboard.Click
        ' Line breaks become spaces so that multi-line clipboard text forms one search term.
        tbSearchTerm.Text = Regex.Replace(Clipboard.GetText(), "\r|\n", " ")
        tsbHere.PerformClick()
    End Sub

    Private Sub btnSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSelection.Click
        Dim myApp As Word.Application = Globals.ThisAddIn.Application
        Dim myDoc As Word.Document = myApp.ActiveDocument
        Dim sText As String = ""


        ' The Word selection reaches the term through the clipboard, which it replaces; unlike the
        ' clipboard button, line breaks are kept.
        myApp.Selection.Copy()


        sText = Clipboard.GetText()
        tbSearchTerm.Text = sText
        tsbHere.PerformClick()
    End Sub

    Public Sub HTML2Txt(ByRef sText As String)
        ' The semicolon is optional in the pattern, and only the five entities below are changed;
        ' any other match, including "&gt" without its semicolon, is returned unchanged. For
        ' example, "a &lt; b" becomes "a < b".
        sText = Regex.Replace(sText, "(&\w+;?)", New MatchEvaluator(AddressOf HtmlEntityEvaluator))
    End Sub
    Private Function HtmlEntityEvaluator(ByVal m As System.Text.RegularExpressions.Match) As String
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

    Private Sub lbl1stAuthor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl1stAuthor.Click, lblTitle.Click, lblAbstract.Click, lblYr.Click, lblSource.Click, lblPMID.Click, lblLine.Click, lblAuthors.Click
        ' Each label's Tag holds the text it adds to the template.
        Dim sTag As String = sender.tag
        AppendCmbOutput(sTag)
    End Sub

    ''' <summary>
    ''' A highlighted Bold or Italic label adds a b or i prefix, which fOUTPUT turns into RTF bold
    ''' or italic: Tag "TI" with Bold on gives "bTI". Bold wins if both are on, and both toggles are
    ''' reset after one use.
    ''' </summary>
    Public Sub AppendCmbOutput(ByRef sText As String)
        If lblBold.BackColor = Color.OrangeRed Then
            sText = "b" & sText
        ElseIf lblItalic.BackColor = Color.OrangeRed Then
            sText = "i" & sText
        End If
        lblBold.BackColor = Color.Transparent
        lblItalic.BackColor = Color.Transparent
        If cmbOutput.Text = "" Then
            cmbOutput.Text = sText
        Else
            cmbOutput.Text = cmbOutput.Text & " " & sText
        End If
    End Sub

    Private Sub lbl1stAuthor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbl1stAuthor.MouseDown, lblTitle.MouseDown, lblAbstract.MouseDown, lblYr.MouseDown, lblSource.MouseDown, lblAuthors.MouseDown, lblCV.MouseDown, lblCV.MouseDown, lblLine.MouseDown, lblClear.MouseDown, lblPMID.MouseDown
        Try
            ' Highlights the label while it is pressed, and the MouseUp handler clears it; lblBold
            ' and lblItalic are not in that list, so their own handler keeps their color as a
            ' toggle.
            sender.backcolor = Color.OrangeRed
        Catch ex As Exception
            Globals.ThisAddIn.MyLog = ("Error...lbl1stAuthor_MouseDown")
        End Try

    End Sub
    Private Sub lbl1stAuthor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbl1stAuthor.MouseUp, lblTitle.MouseUp, lblAbstract.MouseUp, lblYr.MouseUp, lblSource.MouseUp, lblAuthors.MouseUp, lblCV.MouseUp, lblCV.MouseUp, lblLine.MouseUp, lblClear.MouseUp, lblPMID.MouseUp
        Try
            sender.backcolor = Color.Transparent
        Catch ex As Exception
            Globals.ThisAddIn.MyLog = ("Error...lbl1stAuthor_MouseUp")
        End Try

    End Sub

    Private Sub lblCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCV.Click
        ' Replaces the whole template; with no prefix letters, nothing is bold or italic.
        cmbOutput.Text = "AU TI JN VO YR PG"
    End Sub

    Private Sub lblClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblClear.Click
        cmbOutput.Text = ""
    End Sub

    Private Sub lblBold_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblBold.MouseDown, lblItalic.MouseDown
        ' Flips the highlight that AppendCmbOutput reads as the bold or italic toggle.
        If CType(sender.backcolor, Color) = Color.OrangeRed Then
            sender.backcolor = Color.Transparent
        Else
            sender.backcolor = Color.OrangeRed
        End If
    End Sub

    Private Sub TimerPubmed3perS_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPubmed3perS.Tick
        ' Marks that a timer interval has passed since the timer was started.
        bPubmedGreen = True
    End Sub
    ''' <summary>
    ''' Blocks the calling thread in 100 ms steps until 340 ms have passed since timeLastPubmedCall,
    ''' which keeps calls under three per second; before the timer is first started, it returns at
    ''' once.
    ''' </summary>
    Sub LoopTillPubmedGreen()
        Dim dt As System.DateTime
        Dim ts As System.TimeSpan
        If TimerPubmed3perS.Enabled = True Then
            dt = Now
            ts = dt.Subtract(timeLastPubmedCall)
            Do While ts.TotalMilliseconds < 340
                System.Threading.Thread.Sleep(100)
                dt = Now
                ts = dt.Subtract(timeLastPubmedCall)
            Loop
        End If
    End Sub
End Class
