' Turns a pasted list of literature references into a tree of parsed citations and looks each one
' up on PubMed. btnToList_Click splits every text line into title, pages, volume, year and journal
' using the field template in cmbFindTerms. Each line becomes a checked title node whose first
' child holds the fields as [PG:..][VO:..][YR:..][JN:..]. btnCheckPubmed_Click turns that child
' into a PubMed query, OneCriteria fetches and parses the MEDLINE text, and AddRef formats each
' record, stores a tagged MedCite string in sRefs and returns the display line that is added as a
' further child. nRefs, sRefs and sRefsText share one running index, and calls are spaced using
' TimerPubmed3perS and timeLastPubmedCall.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop

Public Class ImportReferenceList
    ''' <summary>
    ''' Tagged MedCite strings written by AddRef at the index nRefs; the array has 1001 slots (0 to
    ''' 1000), and OneCriteria fills them from 1 upward.
    ''' </summary>
    Public sRefs(1000) As String
    ''' <summary>
    ''' Count of PubMed records stored so far. It is set to 0 only in btnToList_Click, so repeated
    ''' searches keep numbering upward, and each display line ends with this number in parentheses.
    ''' </summary>
    Public nRefs As Integer
    ''' <summary>
    ''' Pasted source text for each stored record, at the same index as sRefs.
    ''' </summary>
    Public sRefsText(1000) As String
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
    ''' Cleared on each PubMed call and set again by the timer tick; the wait in LoopTillPubmedGreen
    ''' goes by timeLastPubmedCall instead.
    ''' </summary>
    Public bPubmedGreen As Boolean = True
    Public timeLastPubmedCall As DateTime

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub btnToList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToList.Click
        Try
            Dim node As TreeNode
            Dim Childnode As TreeNode
            Dim sMedCite As String
            Dim sYR As String = ""
            Dim sPG As String = ""
            Dim sSO As String = ""
            Dim sVO As String = ""
            Dim sTI As String = ""

            ' Rebuilding the tree also restarts the record numbering shared with OneCriteria.
            tvRefs.Nodes.Clear()
            nRefs = 0
            'Split into components Then recompile
            For Each s As String In Me.tbRefs.Lines
                If s = "" Then Continue For 'skips blank lines
                ' A line starting with '<' is already tagged. Each field is the text between its
                ' opening tag and the last matching closing tag on that line, or empty when the
                ' tag is absent.
                If Regex.IsMatch(s, "^<") Then 'medcite
                    sPG = ""
                    sVO = ""
                    sSO = ""
                    sYR = ""
                    sPG = Regex.Match(s, "<PG>(.*)</PG>").Groups(1).Value
                    sVO = Regex.Match(s, "<VO>(.*)</VO>").Groups(1).Value
                    sYR = Regex.Match(s, "<YR>(.*)</YR>").Groups(1).Value
                    sSO = Regex.Match(s, "<JN>(.*)</JN>").Groups(1).Value
                    sTI = Regex.Match(s, "<T>(.*)</T>").Groups(1).Value
                Else 'reference
                    Dim reference As String

                    ' The lookahead protects a four-digit year: '12. Smith' loses '12.' (the space
                    ' stays), while '2004 Smith' has no one-to-three-digit run followed by a
                    ' non-digit, so nothing is removed.
                    reference = Regex.Replace(s, "^\d{1,3}(?!\d)\W", "") 'strips leading numbering
                    If reference <> "" Then
                        sPG = ""
                        sVO = ""
                        sSO = ""
                        sYR = ""
                        ' The title node shows the whole reference after the numbering is
                        ' stripped, not what remains once the fields below are cut off.
                        sTI = reference
                        Dim sTemp, sSplit, sRemove, sFormat As String
                        sTemp = cmbFindTerms.Text
                        ' Reads the template from right to left. Each pass takes the last word (a
                        ' field code) and the single separator before it, cuts that field off the
                        ' end of the reference, then trims the separator. For template 'YR;VO:PG'
                        ' and 'Smith J. Title. J Biol 2004;12(3):45-9.' the passes give PG 45, VO
                        ' 12 and YR 2004. The loop ends when the template no longer ends in a word
                        ' character.
                        Do Until Not Regex.IsMatch(sTemp, "\w+\z")
                            sSplit = Regex.Match(sTemp, "(\w+)\z").Groups(1).Value
                            sTemp = Regex.Replace(sTemp, "(\w+)\z", "") ' last group
                            sFormat = Regex.Match(sTemp, "(\W)\z").Groups(1).Value
                            sTemp = Regex.Replace(sTemp, "(\W)\z", "") 'removes separator char

                            ' Codes other than PG, VO, VOi, YR and JN remove nothing from the
                            ' reference, but their separator is still trimmed.
                            Select Case sSplit
                                Case "PG"
                                    ' Takes the first page before an optional dash and end page,
                                    ' so '45-9.' gives 45.
                                    sRemove = "(\w+) *[–-]{0,2} *\w*\.*\z"
                                    sPG = Regex.Match(reference, sRemove).Groups(1).Value
                                    reference = Regex.Replace(reference, sRemove, "")
                                Case "VO"
                                    ' Volume with an optional issue in parentheses, so '12(3)'
                                    ' gives 12; the VOi pattern requires the opening parenthesis.
                                    sRemove = "(\d+)\(?\d*\)?\z"
                                    sVO = Regex.Match(reference, sRemove).Groups(1).Value
                                    reference = Regex.Replace(reference, sRemove, "")
                                Case "VOi"
                                    sRemove = "(\d+)\(\d+\)?\z"
                                    sVO = Regex.Match(reference, sRemove).Groups(1).Value
                                    reference = Regex.Replace(reference, sRemove, "")
                                Case "YR"
                                    ' The greedy .* makes the last four-digit run the year. The
                                    ' match below then keeps only the text before it, dropping the
                                    ' year and anything after.
                                    sRemove = ".*(\d{4}).*?\z"
                                    sYR = Regex.Match(reference, sRemove).Groups(1).Value
                                    reference = Regex.Match(reference, "(.*)\d{4}.*?\z").Groups(1).Value
                                Case "JN"
                                    ' The journal is the final run of word characters, spaces and
                                    ' '|', so 'Title. J Biol' gives 'J Biol'.
                                    sRemove = " *([\w| ]+)\z"
                                    sSO = Regex.Match(reference, sRemove).Groups(1).Value
                                    reference = Regex.Replace(reference, sRemove, "")
                            End Select
                            Select Case sFormat
                                ' '|' trims every trailing non-word character and a space trims
                                ' only spaces. Any other separator is placed into the pattern as
                                ' it stands, with optional spaces around it.
                                Case "|"
                                    reference = Regex.Replace(reference, "\W+\z", "") ' removes trailing non-w char from end of string
                                Case " "
                                    reference = Regex.Replace(reference, " +\z", "") ' removes trailing spaces from end of string
                                Case Else
                                    reference = Regex.Replace(reference, " *" & sFormat & " *\z", "") ' removes trailing separator from end of string
                            End Select
                        Loop
                    End If
                End If
                ' Both tagged and parsed lines end here; sSO is written under the JN label that
                ' btnCheckPubmed_Click reads back.
                sMedCite = "[PG:" & sPG & "][VO:" & sVO & "][YR:" & sYR & "][JN:" & sSO & "]"
                node = tvRefs.Nodes.Add(sTI)
                node.Checked = True
                ' Child 0 always holds the fields; btnCheckPubmed_Click reads it and keeps it when
                ' clearing older results.
                Childnode = node.Nodes.Add(sMedCite)
                Childnode.Checked = False
            Next
        Catch ex As Exception
            sMyLog = "btnToList_Click"
        End Try

    End Sub
    Private Sub btnCheckPubmed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckPubmed.Click
        'take known data of PG, VO, YR, JN
        'to pubmed to find the PMID and load up abstract and notes

        lblMessage.Text = "searching pubmed"

        Dim node As TreeNode
        Dim Childnode As TreeNode
        Dim counter As Integer
        Dim sJN, sPG, sVO, sYR, sST, sRefs() As String
        Dim sRef As String
        Dim iCount As Byte ' tracks child node number

        Try
            For Each node In tvRefs.Nodes
                If node.Checked Then
                    'remove older children
                    For i As Integer = node.Nodes.Count - 1 To 1 Step -1
                        node.Nodes(i).Remove()
                    Next
                    iCount = 0
                    counter = 0
                    'create search string
                    Dim medcite As String
                    medcite = node.Nodes(0).Text
                    sPG = Regex.Match(medcite, "\[PG:(.*?)\]").Groups(1).Value
                    sVO = Regex.Match(medcite, "\[VO:(.*?)\]").Groups(1).Value
                    sYR = Regex.Match(medcite, "\[YR:(.*?)\]").Groups(1).Value
                    sJN = Regex.Match(medcite, "\[JN:(.*?)\]").Groups(1).Value

                    ' Pages, volume and year are all required, e.g. '45[PG] AND 12[Volume] AND
                    ' 2004[PDAT]'; the journal is added only when rb4pt is checked and a journal
                    ' was found.
                    If sPG <> "" And sVO <> "" And sYR <> "" Then
                        If rb4pt.Checked And sJN <> "" Then
                            sST = sPG & "[PG] AND " & sVO & "[Volume] AND " & sYR & "[PDAT] AND " & sJN & "[Journal]"
                        Else
                            sST = sPG & "[PG] AND " & sVO & "[Volume] AND " & sYR & "[PDAT]"
                        End If

                        sRef = OneCriteria(sST, counter, node.Text)
                        ' The result ends with a line break, so the last piece is empty and is
                        ' skipped below.
                        sRefs = Regex.Split(sRef, "\r\n")

                        For Each s As String In sRefs
                            If s <> "" Then
                                iCount += 1

                                Childnode = node.Nodes.Add(s)
                                ' The first hit is checked. When a second hit arrives, the first
                                ' one (index 1, after the fields child) is unchecked again, so a
                                ' hit stays checked only when the search returned exactly one
                                ' record.
                                Select Case iCount
                                    Case 1
                                        Childnode.Checked = True
                                    Case 2
                                        node.Nodes(1).Checked = False
                                End Select

                            End If
                        Next
                    End If

                    ' Nodes without hits, including those lacking pages, volume or year, are
                    ' unchecked so that a later press skips them.
                    If iCount <> 0 Then
                        node.ExpandAll()
                    Else
                        node.Checked = False
                    End If
                End If
            Next
        Catch ex As Exception
            sMyLog = "btnCheckPubmed_Click"
        End Try
    End Sub
    ''' <summary>
    ''' Runs one PubMed search for the MEDLINE text and returns one display line per record, each
    ''' ending in '(n)' and a line break. It returns an empty string after an exception and 'error'
    ''' when the record limit is hit. Each record also advances nRefs and fills sRefs and sRefsText
    ''' at that index, using sRefText as the source text.
    ''' </summary>
    Public Function OneCriteria(ByRef sST As String, ByRef ncount As Integer, ByRef sRefText As String) As String 'returns the references found for the search criteria
        Try
            Dim sSTarr(), sAUs() As String
            Dim sAU, sAU1, sTI, sJT, sTA, sAB, sSO, sPST, sPMID, sYR, sVO, sPG As String
            Dim sST1 As String
            Dim sAU1Temp, sAUTemp, sABTemp As String


            ' Asks for the MEDLINE report as plain text, with at most 10 records shown.
            sST1 = "http://www.ncbi.nlm.nih.gov/pubmed?term=" & sST & "&report=medline&format=text&dispmax=10&email=" & Globals.ThisAddIn.UniqueID
            Dim sResults As String

            Dim oWebClient As Net.WebRequest
            Dim oReader As IO.StreamReader

            Try 'findout if can get to the server
                oWebClient = Net.WebRequest.Create(sST1)
                ' WebTimeOut is read as seconds and turned into milliseconds; Val gives 0 for text
                ' that does not start with a number.
                oWebClient.Timeout = CInt(Int(Val(My.Settings.WebTimeOut) * 1000))
                Dim response As Net.WebResponse = oWebClient.GetResponse

                ' Wait till pubmed allows
                Call LoopTillPubmedGreen()

                'Call up pubmed
                TimerPubmed3perS.Start()
                ' The wait in LoopTillPubmedGreen before the next call is measured from this time
                ' stamp.
                timeLastPubmedCall = Now
                oReader = New IO.StreamReader(response.GetResponseStream())
                bPubmedGreen = False
                sResults = oReader.ReadToEnd

            Catch
                ' Any network or read failure ends this search with no results, so the caller adds
                ' no children.
                lblMessage.Text = "error retreiving pubmed"
                Return ""
            End Try

            ' MEDLINE wraps long fields onto lines indented by six spaces; joining them lets each
            ' field be read from a single line.
            sResults = Regex.Replace(sResults, "\n      ", " ")
            ' Keeps only the text between the first <pre> and the last </pre>; if there is none,
            ' the text is empty and no records are parsed.
            sResults = Regex.Match(sResults, "<pre>(.*)</pre>", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value

            sSTarr = Regex.Split(sResults, "\n")

            'fetch the data
            sPMID = "" 'new for each criteria
            sAU1 = ""
            ' Authors go in slots 1 to 49; slot 0 is never filled here.
            sAUs = New String(50) {} ' New for each criteria
            Dim nAU As Integer = 0
            sSO = ""
            sPST = ""
            sVO = ""
            sPG = ""
            sJT = ""
            sTA = ""
            sABTemp = ""
            sAU = ""
            sTI = ""
            sAB = ""
            sYR = ""
            Dim sLine As String
            Dim sPre As String
            Dim sRefs As String = ""
            For Each sLine In sSTarr
                ' The leading word is the field tag, e.g. 'FAU' or 'PMID'. A blank line, or one
                ' starting with a space or another non-word character, gives an empty tag and
                ' closes the record.
                sPre = Regex.Match(sLine, "(^\w+)").Groups(1).Value

                Select Case sPre
                    Case ""
                        ' A record is added only if a PMID line was seen.
                        If sPMID <> "" Then ' end of record, add it
                            nRefs = nRefs + 1
                            ' Stops the whole search once the index would pass the 1000 upper
                            ' bound of sRefs and sRefsText.
                            If nRefs > 1000 Then
                                MsgBox("Restart")
                                Return "error"
                            End If

                            ' Gives a display line such as '[2004 Smith] Title(3)'; the
                            ' abbreviated journal (TA) is what is passed as the journal.
                            sRefs &= AddRef(sAU1, sYR, sAUs, nAU, sTI, sTA, sVO, sPG, sPMID, sAB, sPST, nRefs) & "(" & nRefs & ")" & vbCrLf
                            sRefsText(nRefs) = sRefText
                            sPMID = "" 'new for each criteria
                            sAU1 = ""
                            sSO = ""
                            ' sAUs keeps older names, but resetting nAU means AddRef reads only
                            ' the slots filled for the next record.
                            nAU = 0
                            sTI = ""
                            sAB = ""
                            sPST = ""
                            sVO = ""
                            sPG = ""
                            sYR = ""
                            sTA = ""
                        End If
                    Case "DP"
                        ' Only the leading digits are kept, e.g. '2004' from '2004 Mar 15'.
                        sYR = Regex.Match(sLine, "^DP  - (\d+)").Groups(1).Value '2004
                    Case "FAU"
                        ' Authors beyond the 49th are skipped and a message is shown.
                        If nAU < 49 Then
                            'take first comma Then strip all whitespace
                            sAUTemp = Regex.Match(sLine, "^FAU - (.*)").Groups(1).Value 'Auth
                            sAU1Temp = Regex.Match(sAUTemp, "(.*),").Groups(1).Value 'Auth
                            nAU = nAU + 1
                            sAUs(nAU) = sAUTemp
                            If sAU1 = "" Then
                                ' The first author's full name, e.g. 'Smith, John A', becomes
                                ' sAU1, which AddRef then shortens.
                                sAU1 = sAUTemp
                                sAU = Regex.Replace(sAU1Temp, " ", "")
                            End If
                        Else
                            lblMessage.Text = "too many authors"
                        End If
                    Case "VI"
                        sVO = Regex.Match(sLine, "^VI  - (.*)").Groups(1).Value
                    Case "PG"
                        sPG = Regex.Match(sLine, "^PG  - (.*)").Groups(1).Value
                    Case "TA"
                        sTA = Regex.Match(sLine, "^TA  - (.*)").Groups(1).Value
                    Case "JT"
                        sJT = Regex.Match(sLine, "^JT  - (.*)").Groups(1).Value
                    Case "SO"
                        sSO = Regex.Match(sLine, "^SO  - (.*)").Groups(1).Value
                    Case "TI"
                        sTI = Regex.Match(sLine, "^TI  - (.*)").Groups(1).Value
                        HTML2Txt(sTI)
                        ' An all-capitals title keeps its first character and lowercases the rest,
                        ' so 'A STUDY OF X' becomes 'A study of x'.
                        If Not Regex.IsMatch(sTI, "[a-z]") Then sTI = Mid(sTI, 1, 1) & Mid(sTI, 2, Len(sTI) - 1).ToLower
                        sABTemp = Regex.Match(sTI, "(.*?)\.?\z").Groups(1).Value
                    Case "PST"
                        sPST = Regex.Match(sLine, "^PST - (.*)").Groups(1).Value
                    Case "PMID"
                        ' Only digits are kept; a non-empty PMID marks the record as ready to add
                        ' when the closing blank line arrives.
                        sPMID = Regex.Match(sLine, "^PMID- (\d+)").Groups(1).Value
                End Select
            Next
            Return sRefs

        Catch ex As Exception
            sMyLog = "OneCriteria"
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Formats one parsed record: it shortens the first author, rewrites every author as 'Surname,
    ''' I. I.', stores the tagged MedCite string in sRefs(nIndex) and returns '[YR AU1] TI'. nIndex
    ''' must lie between 0 and 1000, and the function returns an empty string after an exception.
    ''' sAU1, sVO, sPG and the sAUs entries are changed for the caller as well.
    ''' </summary>
    Public Function AddRef(ByRef sAU1 As String, ByRef sYR As String, ByRef sAUs() As String, ByRef nAU As Integer, Optional ByRef sTI As String = "", Optional ByRef sJN As String = "", _
                            Optional ByRef sVO As String = "", Optional ByRef sPG As String = "", Optional ByRef sPMID As String = "", Optional ByRef sAbstract As String = "", Optional ByRef sPST As String = "", _
                            Optional ByRef nIndex As Integer = -2, Optional ByRef sNotes As String = "", Optional ByRef sHead As String = "", Optional bForceUpdate As Boolean = False) As String
        Try
            'takes the record data
            Dim docc As Word.Document
            Dim appw As Word.Application

            appw = Globals.ThisAddIn.Application
            docc = appw.ActiveDocument


            If sAU1 = "" Then sAU1 = "NoAuthors"

            ' Keeps the text before the first space and drops a comma right before it, so 'Smith,
            ' John A' gives 'Smith'.
            If Regex.IsMatch(sAU1, " ") Then sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value

            Dim sAUTemp As String = ""
            Dim sAU1Temp As String = ""
            Dim sAuts As String
            Dim i, n As Integer

            n = 1 ' makes no diffrerence really
            ' Slot 0 is used only when it holds text; OneCriteria fills authors from slot 1.
            If sAUs(0) <> "" Then n = 0
            For i = n To nAU
                ' With a comma, 'Smith, John Andrew' gives surname 'Smith' and initials 'J A',
                ' then 'J. A. ', stored as 'Smith, J. A.'. Without a comma, 'Smith JA' splits at
                ' the first space and gives the same result.
                If Regex.IsMatch(sAUs(i), ",") Then 'same AU1 Exists Format this One
                    sAU1Temp = Regex.Match(sAUs(i), "(.*?),").Groups(1).Value
                    sAUTemp = Regex.Match(sAUs(i), ", ?(.*)").Groups(1).Value ' * for those having one initial only
                    sAUTemp = Regex.Replace(sAUTemp, "([A-Z])[a-z]*", "$1") ' remove the lowercase letters
                    sAUTemp = Regex.Replace(sAUTemp, "([A-Z])\.? ?", "$1. ")
                Else
                    sAU1Temp = Regex.Match(sAUs(i), "(.*?),? ").Groups(1).Value
                    sAUTemp = Regex.Match(sAUs(i), ".*? (.*)").Groups(1).Value ' * for those having one initial only
                    sAUTemp = Regex.Replace(sAUTemp, "([A-Z])\.? ?", "$1. ")
                End If
                HTML2Txt(sAU1Temp)
                sAUs(i) = sAU1Temp & ", " & RTrim(sAUTemp)
            Next

            sAuts = ""
            For i = n To nAU
                sAuts = sAuts & "<AU>" & sAUs(i) & "</AU>"
            Next
            ' Ahead-of-print records have no volume or pages, so these labels take their place.
            If sPST = "aheadofprint" Then
                sVO = "In Press"
                sPG = "Online"
            End If
            AddRef = "[" & sYR & " " & sAU1 & "] " & sTI
            ' OneCriteria passes nRefs as nIndex, so sRefsText at the same index holds the
            ' matching source text.
            sRefs(nIndex) = "<MedCite><AU1>" & sAU1 & "</AU1><YR>" & sYR & "</YR><AUS>" & sAuts & "</AUS><TI>" & sTI & "</TI><JN>" & sJN & "</JN><PG>" & sPG & "</PG><PMID>" & sPMID & "</PMID><VO>" & sVO & "</VO><Notes>" & sNotes & "</Notes><Head>" & sHead & "</Head></MedCite>"

        Catch ex As Exception
            sMyLog = "error..AddRef"
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Fills the template '[YR AU1] TI' from the record fields. Runs of capitals and digits first
    ''' become braced placeholders, '[{YR} {AU1}] {TI}', which are then replaced, giving e.g. '[2004
    ''' Smith] A title'. For an ahead-of-print record the caller's source text also gains '
    ''' (online-in press)'.
    ''' </summary>
    Public Function fOUTPUT(ByRef sAU1 As String, ByRef sAU As String, ByRef sTI As String, ByRef sAB As String, ByRef sSO As String, ByRef sPST As String, ByRef sPMID As String, ByRef sYR As String) As String
        'takes the record data and formats it

        If sPST = "aheadofprint" Then
            sSO = sSO & " (online-in press)"
        End If

        fOUTPUT = "[YR AU1] TI" 'default

        fOUTPUT = Regex.Replace(fOUTPUT, "([A-Z0-9]+)", "{$1}")
        ' A lowercase letter before a placeholder wraps it, so 'b{TI}' becomes '\b {TI} \b0';
        ' below, '|' becomes a new line and '>' becomes ' \tab0'. The default template contains
        ' none of these.
        fOUTPUT = Regex.Replace(fOUTPUT, "(?<F>[a-z])({.*?})", "\${F} $1 \${F}0")
        fOUTPUT = Regex.Replace(fOUTPUT, "\|", vbNewLine)
        fOUTPUT = Regex.Replace(fOUTPUT, ">", " \tab0")
        fOUTPUT = Regex.Replace(fOUTPUT, "{AU1}", sAU1)
        fOUTPUT = Regex.Replace(fOUTPUT, "{AU}", sAU)
        fOUTPUT = Regex.Replace(fOUTPUT, "{AB}", sAB)
        fOUTPUT = Regex.Replace(fOUTPUT, "{PMID}", sPMID)
        fOUTPUT = Regex.Replace(fOUTPUT, "{YR}", sYR)
        fOUTPUT = Regex.Replace(fOUTPUT, "{SO}", sSO)
        fOUTPUT = Regex.Replace(fOUTPUT, "{TI}", sTI)

    End Function
    Public Sub HTML2Txt(ByRef sText As String)
        ' The whole match is compared. So &gt; and &lt; convert only with the semicolon, and
        ' &ndash, &mdash and &quot only without it. Anything else is returned as matched.
        sText = Regex.Replace(sText, "(&\w+;?)", AddressOf HtmlEntityEvaluator)
    End Sub
    ''' <summary>
    ''' Maps the five entities &amp;gt; &amp;lt; &amp;ndash; &amp;mdash; and &amp;quot;, each
    ''' written with its semicolon, to &gt;, &lt;, -, -- and a double quote. Any other match,
    ''' including one without the semicolon such as &amp;gt or &amp;amp, comes back unchanged.
    ''' </summary>
    Private Function HtmlEntityEvaluator(ByVal m As System.Text.RegularExpressions.Match) As String
        Dim mValue As String = m.Groups(0).Value
        If mValue = "&gt;" Then
            Return ">"
        ElseIf mValue = "&lt;" Then
            Return "<"
        ElseIf mValue = "&ndash;" Then
            Return "-"
        ElseIf mValue = "&mdash;" Then
            Return "--"
        ElseIf mValue = "&quot;" Then
            Return """"
        End If
        Return m.Groups(0).Value
    End Function

    Private Sub ImportDatabaseSelectionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportDatabaseSelectionToolStripMenuItem.Click
        ' Each '|'-separated piece of the selection becomes one line for btnToList_Click to parse.
        Me.tbRefs.Lines = Regex.Split(Globals.ThisAddIn.CiteManSelectedRefs, "\|")


    End Sub

    Private Sub tbRefs_MouseDown(sender As Object, e As MouseEventArgs) Handles tbRefs.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right-click opens the import menu at the cursor, dropping up and to the right.
            cmsImportList.Show(MousePosition, ToolStripDropDownDirection.AboveRight)
        End If


    End Sub

    Private Sub FixPDFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FixPDFToolStripMenuItem.Click
        Dim sText As String = Me.tbRefs.Text
        ' Rejoins references that a PDF copy broke across lines. Each break becomes a marker, a
        ' break before 'digits.' becomes the start of a new entry, and the rest become spaces. '1.
        ' Smith J. A', 'title.', '2. Lee K.' turns into the two lines '1. Smith J. A title.' and
        ' '2. Lee K.'.
        sText = Regex.Replace(sText, "\r\n", "{}{}")
        sText = Regex.Replace(sText, "{}{}(\d+\.)", "//$1")
        sText = Regex.Replace(sText, "{}{}", " ")
        sText = Regex.Replace(sText, "//", vbCrLf)
        Me.tbRefs.Text = sText
    End Sub

    Private Sub TimerPubmed3perS_Tick(sender As Object, e As EventArgs) Handles TimerPubmed3perS.Tick
        ' Marks that a timer interval has passed since the last call was started.
        bPubmedGreen = True
    End Sub

    ''' <summary>
    ''' Blocks the calling thread only after the timer has been started by an earlier call. It
    ''' sleeps in 100 ms steps until at least 340 ms have passed since timeLastPubmedCall, which
    ''' keeps calls under three per second. With a call 150 ms ago it sleeps twice and leaves at
    ''' about 350 ms.
    ''' </summary>
    Public Sub LoopTillPubmedGreen()
        If TimerPubmed3perS.Enabled Then
            Do
                If Now.Subtract(timeLastPubmedCall).TotalMilliseconds >= 340 Then Exit Do  ' if <340 then loop
                System.Threading.Thread.Sleep(100)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Matches the log routine that sMyLog hands to Invoke, which passes the logged text as its
    ''' single argument.
    ''' </summary>
    Public Delegate Sub oMyLog(ByRef sRef As String)
End Class
