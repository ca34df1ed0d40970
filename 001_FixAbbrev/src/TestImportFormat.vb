' A Windows Forms dialog in a Word add-in lets the user try an import format against the codes of
' fields in the active Word document. An import format is a list of regular expressions, and the
' dialog also keeps named formats in the ImportFormat setting. Moving between references loads a
' field's code into tbSampleField after NormalizeENDataFields2 has rewritten that code in the
' document. btnTest_Click then splits the text into citations on the master tag and lists the
' title, journal, pages, year and authors of the citation chosen by lblCitations in lbResults. The
' navigation state lives as text in lblRefs, lblTotalRefs, lblCitations and lblTotalCits, and
' stored formats take the form Name{regex,regex,...} joined by '/'.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop

Public Class TestImportFormat
    ''' <summary>
    ''' Index of the combo entry the user last selected, so a save can still find the stored entry
    ''' under its old name after the combo text has been edited to a new name.
    ''' </summary>
    Dim nSelectedIndex2 As Integer
    ''' <summary>
    ''' Set to True around programmatic changes to the combo items so that SelectedIndexChanged does
    ''' not reload tbRegexes over the user's unsaved edits.
    ''' </summary>
    Public bInternalImportFormatChange As Boolean = False

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Saving here also persists entries added by lblAddImportFormat_Click, which changes the
        ' setting without saving it.
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Closes without calling My.Settings.Save.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Splits a spec of the form "pattern|options". For "journal|1" the category is "journal" and
    ''' Val("1") gives 1, which is IgnoreCase. The category runs to the last '|', while the options
    ''' text starts after the first '|', and non-numeric options text gives 0 (None). A spec without
    ''' '|' is used whole and defaults to IgnoreCase.
    ''' </summary>
    Sub SplitCodeType2(ByVal sInput As String, ByRef sCategory As String, ByRef iOptions As RegexOptions)
        If Regex.IsMatch(sInput, "\|") = True Then
            sCategory = Regex.Match(sInput, "(.*)\|").Groups(1).Value
            iOptions = Val(Regex.Match(sInput, "\|(.*)").Groups(1).Value)
        Else
            sCategory = sInput
            iOptions = RegexOptions.IgnoreCase
        End If

    End Sub
    ''' <summary>
    ''' Returns group 1 of the first match, or "" when nothing matches. A plain tag name T becomes
    ''' &lt;T&gt;(.*)&lt;/T&gt;, and a spec containing a parenthesised group is used as written. '~'
    ''' separates alternatives that are tried left to right, and the first one that matches wins.
    ''' Because (.*) is greedy, "&lt;t&gt;A&lt;/t&gt;&lt;t&gt;B&lt;/t&gt;" with spec "t" yields
    ''' "A&lt;/t&gt;&lt;t&gt;B".
    ''' </summary>
    Function Extractor(ByRef sInput As String, ByRef sRegex As String, ByRef iOptions As RegexOptions) As String
        Dim sFound As String = ""
        Dim i As Integer
        Dim sRegArray() As String

        If Regex.IsMatch(sRegex, "~") = True Then
            sRegArray = Regex.Split(sRegex, "~")
            For i = 0 To sRegArray.Count - 1
                ' An alternative with its own group is not wrapped; it is tested only by the check
                ' below.
                If Regex.IsMatch(sRegArray(i), "\(.*\)") = True Then

                Else
                    sRegArray(i) = "<" & sRegArray(i) & ">(.*)</" & sRegArray(i) & ">"
                    If Regex.IsMatch(sInput, sRegArray(i), iOptions) = True Then
                        sFound = Regex.Match(sInput, sRegArray(i), iOptions).Groups(1).Value
                        Exit For
                    End If
                End If

                ' For a wrapped alternative, this repeats the pattern that has just failed above,
                ' so only parenthesised alternatives can succeed here.
                If Regex.IsMatch(sInput, sRegArray(i), iOptions) = True Then
                    sFound = Regex.Match(sInput, sRegArray(i), iOptions).Groups(1).Value
                    Exit For
                End If
            Next
        ElseIf Regex.IsMatch(sRegex, "\(.*\)") = True Then
            sFound = Regex.Match(sInput, sRegex, iOptions).Groups(1).Value
        Else
            sFound = Regex.Match(sInput, "<" & sRegex & ">(.*)</" & sRegex & ">", iOptions).Groups(1).Value
        End If
        Return sFound
    End Function
    ''' <summary>
    ''' Matches '&amp;' followed by word characters and an optional ';'. Only the six listed forms
    ''' with a semicolon are replaced, so "a &amp;lt; b &amp;ndash; c" becomes "a &lt; b - c".
    ''' Anything else, such as "&amp;amp;" or "&amp;gt" without ';', is put back unchanged.
    ''' </summary>
    Public Sub HTML2Txt(ByRef sText As String)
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
            Case "&apos;"
                Return "'"


        End Select
        Return m.Groups(0).Value
    End Function
    ''' <summary>
    ''' The lazy .*? removes each tag on its own, so "&lt;i&gt;Nature&lt;/i&gt; Rev" becomes "Nature
    ''' Rev" and the text between tags is kept.
    ''' </summary>
    Public Sub RemoveXML(ByRef sText As String)
        sText = Regex.Replace(sText, "<.*?>", "")
    End Sub

    ''' <summary>
    ''' Runs the import format in tbRegexes against the code text in tbSampleField. lbResults
    ''' receives, in order: FOUND, the citation text, title, book title, journal, issue, pages,
    ''' year, authors, the author block and the rebuilt author list.
    ''' </summary>
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        lbResults.Items.Clear()
        Dim sSourceField As String
        Dim sRegJournal As String
        Dim iOptionsJournal As RegexOptions
        Dim sRegTitle As String
        Dim iOptionsTitle As RegexOptions
        Dim sRegBookTitle As String
        Dim iOptionsBookTitle As RegexOptions
        Dim sRegYear As String
        Dim iOptionsYear As RegexOptions
        Dim sRegIssue As String
        Dim iOptionsIssue As RegexOptions
        Dim sRegPages As String
        Dim iOptionsPages As RegexOptions
        Dim sRegAuthors As String
        Dim iOptionsAuthors As RegexOptions
        Dim sRegAuthorBlock As String
        Dim iOptionsAuthorBlock As RegexOptions
        Dim sRegAuthorTag As String
        Dim iOptionsAuthorTag As RegexOptions
        Dim sRegMasterTag As String


        Dim sTestImportFormat() As String

        sTestImportFormat = tbRegexes.Lines
        If sTestImportFormat.Count < 11 Then
            Exit Sub
        End If

        sRegMasterTag = sTestImportFormat(1)
        sRegTitle = ""
        SplitCodeType2(sTestImportFormat(2), sRegTitle, iOptionsTitle)
        sRegBookTitle = ""
        SplitCodeType2(sTestImportFormat(3), sRegBookTitle, iOptionsBookTitle)
        sRegJournal = ""
        SplitCodeType2(sTestImportFormat(4), sRegJournal, iOptionsJournal)
        sRegIssue = ""
        SplitCodeType2(sTestImportFormat(5), sRegIssue, iOptionsIssue)
        sRegPages = ""
        SplitCodeType2(sTestImportFormat(6), sRegPages, iOptionsPages)
        sRegYear = ""
        SplitCodeType2(sTestImportFormat(7), sRegYear, iOptionsYear)
        sRegAuthors = ""
        SplitCodeType2(sTestImportFormat(8), sRegAuthors, iOptionsAuthors)
        sRegAuthorBlock = ""
        SplitCodeType2(sTestImportFormat(9), sRegAuthorBlock, iOptionsAuthorBlock)
        sRegAuthorTag = ""
        SplitCodeType2(sTestImportFormat(10), sRegAuthorTag, iOptionsAuthorTag)

        sSourceField = tbSampleField.Text


        Dim sPageStart As String = ""
        Dim sPageEnd As String = ""
        Dim sTitle As String = ""
        Dim sBookTitle As String = ""
        Dim sJournal As String = ""
        Dim sIssue As String = ""
        Dim sPages As String = ""
        Dim sYear As String = ""
        Dim sPageStartRaw As String = ""
        Dim sPageEndRaw As String = ""
        Dim sAuthors As String
        Dim bReportMatch As Boolean

        bReportMatch = False
        ' A pages spec with a hyphen names separate start and end specs. "sp-ep" gives "sp" and
        ' "ep", but a hyphen inside a pattern such as [0-9] also triggers this split.
        If Regex.IsMatch(sRegPages, "-") = True Then
            sPageStart = Regex.Match(sRegPages, "(.*)-").Groups(1).Value
            sPageEnd = Regex.Match(sRegPages, "-(.*)").Groups(1).Value
        End If
        Dim sStuff As String
        ' The master tag is matched without options, so it is case-sensitive.
        If Regex.IsMatch(sSourceField, sRegMasterTag) = True Then
            lbResults.Items.Add("FOUND")
            ' Text is kept from the first master tag on, so the split's first piece is the empty
            ' text before that tag. For "<r>a<r>b" the pieces are "", "a" and "b", which makes a
            ' count of 2, and index 0 never carries a citation.
            sSourceField = Regex.Match(sSourceField, "(" & sRegMasterTag & ".*)").Groups(1).Value
            Dim sCitationData() As String = Regex.Split(sSourceField, sRegMasterTag)
            lblTotalCits.Text = sCitationData.Count - 1
            sSourceField = ""
            Dim nCount As Integer = -1
            For Each sStuff In sCitationData
                nCount = nCount + 1
                ' Only the piece at the position held in lblCitations is processed; Exit For then
                ' ends the loop.
                If nCount = Val(lblCitations.Text) AndAlso sStuff <> "" Then
                    'found the match
                    lbResults.Items.Add(sStuff)
                    sTitle = Extractor(sStuff, sRegTitle, iOptionsTitle)
                    ' The title is entity-decoded and trimmed; book title, issue and year are
                    ' listed as extracted.
                    HTML2Txt(sTitle)
                    sTitle = Trim(sTitle)
                    lbResults.Items.Add(sTitle)
                    sBookTitle = Extractor(sStuff, sRegBookTitle, iOptionsBookTitle)
                    lbResults.Items.Add(sBookTitle)
                    sJournal = Extractor(sStuff, sRegJournal, iOptionsJournal)
                    ' Tags are stripped before entities are decoded, so a decoded "<" from "&lt;"
                    ' is not mistaken for a tag.
                    RemoveXML(sJournal)
                    HTML2Txt(sJournal)
                    lbResults.Items.Add(sJournal)

                    sIssue = Extractor(sStuff, sRegIssue, iOptionsIssue)
                    lbResults.Items.Add(sIssue)
                    ' A pages result is built as "start-end" only when the start is found;
                    ' otherwise sPages keeps its initial "". With spec "sp-ep",
                    ' "<sp>12</sp><ep>19</ep>" gives "12-19".
                    If Regex.IsMatch(sRegPages, "-") = True Then
                        sPageStartRaw = Extractor(sStuff, sPageStart, iOptionsPages)
                        sPageEndRaw = Extractor(sStuff, sPageEnd, iOptionsPages)
                        If sPageStartRaw <> "" Then
                            sPages = sPageStartRaw & "-" & sPageEndRaw
                        End If
                    Else
                        sPages = Extractor(sStuff, sRegPages, iOptionsPages)
                    End If
                    lbResults.Items.Add(sPages)

                    sYear = Extractor(sStuff, sRegYear, iOptionsYear)


                    lbResults.Items.Add(sYear)

                    sAuthors = Extractor(sStuff, sRegAuthors, iOptionsAuthors)
                    ' Periods become spaces before trimming, so "J.A. Smith" becomes "J A  Smith".
                    sAuthors = Regex.Replace(sAuthors, "\.", " ")
                    sAuthors = Trim(sAuthors)

                    HTML2Txt(sAuthors)
                    lbResults.Items.Add(sAuthors)
                    Dim sStuff1 As String
                    sStuff1 = Extractor(sStuff, sRegAuthorBlock, iOptionsAuthorBlock)
                    ' Closing author tags are removed and the block is split on the opening tag,
                    ' both with the author tag's options. "<a>Smith, JA</a><a>Doe B</a>" gives the
                    ' pieces "", "Smith, JA" and "Doe B".
                    sStuff1 = Regex.Replace(sStuff1, "</" & sRegAuthorTag & ">", "", iOptionsAuthorTag)
                    lbResults.Items.Add(sStuff1)
                    Dim sAuthors1() As String = Regex.Split(sStuff1, "<" & sRegAuthorTag & ">", iOptionsAuthorTag)
                    Dim i As Integer
                    Dim sInitials As String = ""
                    Dim sName As String = ""
                    Dim nStart As Integer = 1
                    Dim nEnd As Integer = sAuthors1.Count - 1
                    ' A leading empty piece is skipped; text before the first author tag counts as
                    ' an author. Split always returns at least one piece, so an empty block gives
                    ' nStart 1 and nEnd 0, and both loops are skipped.
                    If sAuthors1(0) <> "" Then nStart = 0

                    For i = nStart To nEnd
                        ' In the comma form, the surname is the text before the first comma and
                        ' the initials are the text after it, with one optional space dropped.
                        If Regex.IsMatch(sAuthors1(i), ",") = True Then
                            sName = Regex.Match(sAuthors1(i), "(.*?),").Groups(1).Value
                            sInitials = Regex.Match(sAuthors1(i), ", ?(.*)").Groups(1).Value
                            ' Each capital letter, with an optional dot and space, becomes "X. ",
                            ' so "JA" becomes "J. A. " and RTrim below leaves "J. A.". Lowercase
                            ' letters pass through unchanged.
                            sInitials = Regex.Replace(sInitials, "([A-Z])\.? ?", "$1. ")
                        Else
                            ' Without a comma, the surname is the text before the first space and
                            ' the initials are the text after it: "Doe B" gives "Doe, B.". A
                            ' single word without a space yields empty parts and the result ", ".
                            sName = Regex.Match(sAuthors1(i), "(.*?),? ").Groups(1).Value
                            sInitials = Regex.Match(sAuthors1(i), ".*? (.*)").Groups(1).Value
                            sInitials = Regex.Replace(sInitials, "([A-Z])\.? ?", "$1. ")
                        End If

                        HTML2Txt(sName)
                        sAuthors1(i) = sName & ", " & RTrim(sInitials)
                    Next
                    Dim sNewAuthors As String = ""
                    ' The author list is rebuilt as a run of <AU>name, initials</AU> elements.
                    For i = nStart To nEnd
                        sNewAuthors = sNewAuthors & "<AU>" & sAuthors1(i) & "</AU>"
                    Next
                    lbResults.Items.Add(sNewAuthors)
                    Exit For
                End If
            Next

        Else
            lbResults.Items.Add("NOT FOUND")
        End If


    End Sub

    ''' <summary>
    ''' Shows field 1 of the active document. The total counts every field and is later reduced by
    ''' NormalizeENDataFields2. lblCitations is not reset here and the test is not rerun.
    ''' </summary>
    Private Sub btnRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestart.Click
        Dim wrdDoc As Word.Document
        Dim wrdApp As Word.Application
        wrdDoc = Globals.ThisAddIn.Application.ActiveDocument
        wrdApp = Globals.ThisAddIn.Application
        lblTotalRefs.Text = Format(wrdDoc.Fields.Count)
        lblRefs.Text = "1"
        ' Word field indexes start at 1; a document with no field has nothing to show.
        If wrdDoc.Fields.Count = 0 Then Exit Sub
        Dim wrdField As Word.Field = wrdDoc.Fields(1)
        lblFieldResult.Text = wrdField.Result.Text
        ' This call rewrites the field's code in the live document, not only the text shown.
        NormalizeENDataFields2(wrdField)
        tbSampleField.Text = wrdField.Code.Text


    End Sub

    Private Sub lblNextCit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNextCit.Click
        ' The bound is the citation count found by the last successful test; the label text is
        ' converted implicitly for the comparison.
        If Val(lblCitations.Text) < lblTotalCits.Text Then
            lblCitations.Text = Format(Val(lblCitations.Text + 1))
            btnTest_Click(sender, e)
        End If
    End Sub

    Private Sub lblPrevCit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrevCit.Click
        ' Stops at citation 0, the empty piece before the first master tag.
        If Val(lblCitations.Text) > 0 Then
            lblCitations.Text = Format(Val(lblCitations.Text - 1))
            btnTest_Click(sender, e)
        End If

    End Sub
    ''' <summary>
    ''' Rewrites an EN.CITE field's code in place as " ADDIN EN.CITE " followed by the field's data,
    ''' re-read byte by byte. Fields with empty Data are left alone.
    ''' </summary>
    Public Sub NormalizeENDataFields2(ByVal fld As Word.Field)
        Try
            Dim bytes() As Byte
            Dim ANSIstring As String
            Dim sActField As String
            sActField = fld.Code.Text
            If fld.Data <> "" Then
                ' The '.' in the pattern matches any character.
                If Regex.IsMatch(sActField, "ADDIN EN.CITE.DATA") Then
                    ' Nested fields inside this field are taken off the reference total, so the
                    ' Next bound shrinks.
                    lblTotalRefs.Text = Val(lblTotalRefs.Text) - Val(fld.Code.Fields.Count)
                    ' Convert bytes to String.
                    bytes = System.Text.Encoding.Unicode.GetBytes(fld.Data)
                    ANSIstring = System.Text.Encoding.Default.GetString(bytes)
                    ' Each two-character run whose first character is U+00C2 or U+00C3 is passed
                    ' to Utf8PairEvaluator.
                    ANSIstring = Regex.Replace(ANSIstring, "([\xc2-\xc3].)", AddressOf Utf8PairEvaluator)

                    fld.Code.Text = " ADDIN EN.CITE " & ANSIstring
                Else

                    ' For other EN.CITE fields the data is taken from the first nested field, and
                    ' only when one exists.
                    If Regex.IsMatch(sActField, "ADDIN EN.CITE") And fld.Code.Fields.Count > 0 Then
                        ' The data comes from the first nested field, because Word field
                        ' collections are 1-based.
                        bytes = System.Text.Encoding.Unicode.GetBytes(fld.Code.Fields(1).Data)
                        ANSIstring = System.Text.Encoding.Default.GetString(bytes)

                        ANSIstring = Regex.Replace(ANSIstring, "([\xc2-\xc3].)", AddressOf Utf8PairEvaluator)

                        fld.Code.Text = " ADDIN EN.CITE " & ANSIstring
                    End If


                End If
            End If
        Catch ex As Exception
            ' Any failure is swallowed after setting MyLog. The field keeps whatever state it
            ' reached, and callers go on to read its code.
            Globals.ThisAddIn.MyLog = "Error...TestImportFormat2..NormalizeENDataFields2"
        End Try


    End Sub
    ''' <summary>
    ''' Collapses a two-character pair into one character. With lead 195 the result is the second
    ''' character plus 64, so (195,169) becomes 233; with lead 194 the result is the second
    ''' character, so (194,176) becomes 176. Unlisted pairs, such as lead 194 with a second
    ''' character below 161 or any second character below 128, are returned unchanged.
    ''' </summary>
    Private Function Utf8PairEvaluator(ByVal m As Match) As String
        Select Case m.Groups(0).Value
            Case Chr(195) & Chr(128) '@ A-grave
                Return Chr(192)
            Case Chr(195) & Chr(129) '@ A-acute...
                Return Chr(193)
            Case Chr(195) & Chr(130) '@ A-circumflex
                Return Chr(194)
            Case Chr(195) & Chr(131) '@ A-tilde
                Return Chr(195)
            Case Chr(195) & Chr(132) '@ A-diaeresis
                Return Chr(196)
            Case Chr(195) & Chr(133) '@ A-ring
                Return Chr(197)
            Case Chr(195) & Chr(134) '@ AE-dipthong
                Return Chr(198)
            Case Chr(195) & Chr(135) '@ C-redilla
                Return Chr(199)
            Case Chr(195) & Chr(136) '@ E-grave
                Return Chr(200)
            Case Chr(195) & Chr(137) '@ E-acute
                Return Chr(201)
            Case Chr(195) & Chr(138) '@ E-circumflex
                Return Chr(202)
            Case Chr(195) & Chr(139) '@ E-diaeresis
                Return Chr(203)
            Case Chr(195) & Chr(140) '@ I-grave
                Return Chr(204)
            Case Chr(195) & Chr(141) '@ I-acute
                Return Chr(205)
            Case Chr(195) & Chr(142) '@ I-circumflex
                Return Chr(206)
            Case Chr(195) & Chr(143) '@ I-diaeresis
                Return Chr(207)
            Case Chr(195) & Chr(144) '@ ETH-Icelandic
                Return Chr(208)
            Case Chr(195) & Chr(145) '@ N-tilde
                Return Chr(209)
            Case Chr(195) & Chr(146) '@ O-grave
                Return Chr(210)
            Case Chr(195) & Chr(147) '@ O-acute
                Return Chr(211)
            Case Chr(195) & Chr(148) '@ O-circumflex
                Return Chr(212)
            Case Chr(195) & Chr(149) '@ O-tilde
                Return Chr(213)
            Case Chr(195) & Chr(150) '@ O-diaeresis
                Return Chr(214)
            Case Chr(195) & Chr(151) '@ multiplication symbol
                Return Chr(215)
            Case Chr(195) & Chr(152) '@ O-slash
                Return Chr(216)
            Case Chr(195) & Chr(153) '@ U-grave
                Return Chr(217)
            Case Chr(195) & Chr(154) '@ U-acute
                Return Chr(218)
            Case Chr(195) & Chr(155) '@ U-circumflex
                Return Chr(219)
            Case Chr(195) & Chr(156) '@ U-diaeresis
                Return Chr(220)
            Case Chr(195) & Chr(157) '@ Y-acute
                Return Chr(221)
            Case Chr(195) & Chr(158) '@ THORN-Icelandic
                Return Chr(222)
            Case Chr(195) & Chr(159) '@ Esszett -German
                Return Chr(223)
            Case Chr(195) & Chr(160) '@ 224 a-grave
                Return Chr(224)
            Case Chr(195) & Chr(161) '@ a-acute
                Return Chr(225)
            Case Chr(195) & Chr(162) '@ a-circumflex
                Return Chr(226)
            Case Chr(195) & Chr(163) '@ a-tilde
                Return Chr(227)
            Case Chr(195) & Chr(164) '@ a-diaeresis
                Return Chr(228)
            Case Chr(195) & Chr(165) '@ a-ring
                Return Chr(229)
            Case Chr(195) & Chr(166) '@ ae-dipthong
                Return Chr(230)
            Case Chr(195) & Chr(167) '@ c-redilla
                Return Chr(231)
            Case Chr(195) & Chr(168) '@ e-grave
                Return Chr(232)
            Case Chr(195) & Chr(169) '@ e-acute
                Return Chr(233)
            Case Chr(195) & Chr(170) '@ e-circumflex
                Return Chr(234)
            Case Chr(195) & Chr(171) '@ e-diaeresis
                Return Chr(235)
            Case Chr(195) & Chr(172) '@ i-grave
                Return Chr(236)
            Case Chr(195) & Chr(173) '@ i-acute
                Return Chr(237)
            Case Chr(195) & Chr(174) '@ i-circumflex
                Return Chr(238)
            Case Chr(195) & Chr(175) '@ i-diaeresis
                Return Chr(239)
            Case Chr(195) & Chr(176) '@ eth-Icelandic
                Return Chr(240)
            Case Chr(195) & Chr(177) '@ n-tilde
                Return Chr(241)
            Case Chr(195) & Chr(178) '@ o-grave
                Return Chr(242)
            Case Chr(195) & Chr(179) '@ o-acute
                Return Chr(243)
            Case Chr(195) & Chr(180) '@ o-circumflex
                Return Chr(244)
            Case Chr(195) & Chr(181) '@ o-tilde
                Return Chr(245)
            Case Chr(195) & Chr(182) '@ o-diaeresis
                Return Chr(246)
            Case Chr(195) & Chr(183) '@ division symbol
                Return Chr(247)
            Case Chr(195) & Chr(184) '@ o-slash
                Return Chr(248)
            Case Chr(195) & Chr(185) '@ u-grave
                Return Chr(249)
            Case Chr(195) & Chr(186) '@ u-acute
                Return Chr(250)
            Case Chr(195) & Chr(187) '@ u-circumflex
                Return Chr(251)
            Case Chr(195) & Chr(188) '@ u-diaeresis
                Return Chr(252)
            Case Chr(195) & Chr(189) '@ y-acute
                Return Chr(253)
            Case Chr(195) & Chr(190) '@ thorn-Icelandic
                Return Chr(254)
            Case Chr(195) & Chr(191) '@ y-diaeresis
                Return Chr(255)

            Case Chr(194) & Chr(161)
                Return Chr(161)
            Case Chr(194) & Chr(162) '@ cent sign
                Return Chr(162)
            Case Chr(194) & Chr(163) '@ pound sterling sign
                Return Chr(163)
            Case Chr(194) & Chr(164) '@ currency sign  "
                Return Chr(164)
            Case Chr(194) & Chr(165) '@ yen sign
                Return Chr(165)
            Case Chr(194) & Chr(166) '@ broken vertical bar
                Return Chr(166)
            Case Chr(194) & Chr(167) '@ section sign
                Return Chr(167)
            Case Chr(194) & Chr(168) '@ diaeresis
                Return Chr(168)
            Case Chr(194) & Chr(169) '@ copyright sign
                Return Chr(169)
            Case Chr(194) & Chr(170) '@ feminine ordinal
                Return Chr(170)
            Case Chr(194) & Chr(171) '@ left angle quote
                Return Chr(171)
            Case Chr(194) & Chr(172) '@ not sign
                Return Chr(172)
            Case Chr(194) & Chr(173) '@ soft hyphen
                Return Chr(173)
            Case Chr(194) & Chr(174) '@ R-circle
                Return Chr(174)
            Case Chr(194) & Chr(175) '@ macron
                Return Chr(175)
            Case Chr(194) & Chr(176) '@ degree sign
                Return Chr(176)
            Case Chr(194) & Chr(177) '@ plus/minus symbol
                Return Chr(177)
            Case Chr(194) & Chr(178) '@ superscript 2
                Return Chr(178)
            Case Chr(194) & Chr(179) '@ superscript 3
                Return Chr(179)
            Case Chr(194) & Chr(180) '@ acute accent
                Return Chr(180)
            Case Chr(194) & Chr(181) '@ Greek mu
                Return Chr(181)
            Case Chr(194) & Chr(182) '@ pilcrow (paragraph)
                Return Chr(182)
            Case Chr(194) & Chr(183) '@ middle dot
                Return Chr(183)
            Case Chr(194) & Chr(184) '@ cedilla
                Return Chr(184)
            Case Chr(194) & Chr(185) ''@superscript 1
                Return Chr(185)
            Case Chr(194) & Chr(186) ''@masculine ordinal
                Return Chr(186)
            Case Chr(194) & Chr(187) ''@right angle quote
                Return Chr(187)
            Case Chr(194) & Chr(188) ''@one-fourth fraction
                Return Chr(188)
            Case Chr(194) & Chr(189) ''@one-half fraction
                Return Chr(189)
            Case Chr(194) & Chr(190) ''@three-fourths fraction
                Return Chr(190)
            Case Chr(194) & Chr(191) '@inverted question mark
                Return Chr(191)

        End Select
        Return m.Groups(0).Value
    End Function

    Private Sub lblPrevRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrevRef.Click
        ' Fields are indexed from 1, so Previous stops there. Each move resets the citation to 0,
        ' normalizes the new field and reruns the test.
        If Val(lblRefs.Text) > 1 Then
            lblRefs.Text = Format(Val(lblRefs.Text - 1))
            lblCitations.Text = "0"
            Dim wrdDoc As Word.Document
            wrdDoc = Globals.ThisAddIn.Application.ActiveDocument
            Dim wrdField As Word.Field = wrdDoc.Fields(CInt(Val(lblRefs.Text)))
            lblFieldResult.Text = wrdField.Result.Text
            NormalizeENDataFields2(wrdField)
            tbSampleField.Text = wrdField.Code.Text
            btnTest_Click(sender, e)
        End If
    End Sub

    Private Sub lblNextRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNextRef.Click
        ' The bound is lblTotalRefs as it was last reduced by NormalizeENDataFields2.
        If Val(lblRefs.Text) < lblTotalRefs.Text Then
            lblRefs.Text = Format(Val(lblRefs.Text + 1))
            lblCitations.Text = "0"
            Dim wrdDoc As Word.Document
            wrdDoc = Globals.ThisAddIn.Application.ActiveDocument
            Dim wrdField As Word.Field = wrdDoc.Fields(CInt(Val(lblRefs.Text)))
            lblFieldResult.Text = wrdField.Result.Text
            NormalizeENDataFields2(wrdField)
            tbSampleField.Text = wrdField.Code.Text
            btnTest_Click(sender, e)
        End If

    End Sub

    Private Sub lbl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblNextCit.MouseDown, lblNextRef.MouseDown, lblPrevCit.MouseDown, lblPrevRef.MouseDown
        ' Colours a navigation label while it is pressed; sender is late-bound, so any control
        ' with BackColor works.
        sender.backcolor = Color.OrangeRed
    End Sub

    Private Sub lbl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblNextCit.MouseUp, lblNextRef.MouseUp, lblPrevCit.MouseUp, lblPrevRef.MouseUp
        sender.backcolor = Color.Transparent

    End Sub

    Private Sub TestImportFormat_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Keeps the layout table 100 pixels shorter than the form.
        tlbMaster.Height = Me.Height - 100
    End Sub

    Private Sub cmbImportFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbImportFormat.SelectedIndexChanged
        ' Loads the body of the stored entry named by the combo text into tbRegexes, one line per
        ' comma-separated part.
        If bInternalImportFormatChange = False Then
            Dim sCurrentFormatStr As String
            Dim sCurrentFormats As String()
            Dim sCurrentFormat As String
            Dim sCurrFormatName As String
            sCurrentFormatStr = My.Settings.ImportFormat.ToString
            ' Entries are split on '/'. A name runs to the first '{' and a body runs from the
            ' first '{' to the first '}', so a regex line holding ',', '/' or '}' is split or cut
            ' when read back.
            sCurrentFormats = Regex.Split(sCurrentFormatStr, "/")
            For Each sCurrentFormat In sCurrentFormats
                sCurrFormatName = Regex.Match(sCurrentFormat, "(.*?){").Groups(1).Value
                ' The first entry with a matching name wins.
                If sCurrFormatName = cmbImportFormat.Text Then
                    sCurrentFormat = Regex.Match(sCurrentFormat, "{(.*?)}").Groups(1).Value
                    tbRegexes.Lines = System.Text.RegularExpressions.Regex.Split(sCurrentFormat, ",")
                    Exit For
                End If
            Next
            ' The index is recorded even when no entry matched, so a later save targets this
            ' position.
            nSelectedIndex2 = cmbImportFormat.SelectedIndex
        End If

    End Sub

    Private Sub lblAddImportFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblAddImportFormat.Click
        Dim sSettingsVal As String
        sSettingsVal = My.Settings.ImportFormat.ToString
        ' Appends an empty entry and selects it. The selection reloads tbRegexes from the empty
        ' body, giving one blank line. Nothing is saved until OK or the save label is used.
        My.Settings.ImportFormat = sSettingsVal & "/New Entry{}"
        cmbImportFormat.Items.Add("New Entry")
        cmbImportFormat.SelectedIndex = cmbImportFormat.Items.Count - 1
    End Sub

    Private Sub lblSaveImportFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSaveImportFormat.Click
        Dim sCurrentFormatStr As String
        Dim sCurrentFormats As String()
        Dim sCurrentFormat As String
        Dim sCurrFormatName As String
        sCurrentFormatStr = My.Settings.ImportFormat.ToString
        sCurrentFormats = Regex.Split(sCurrentFormatStr, "/")
        sCurrentFormatStr = ""
        Dim K As Integer
        Dim iCount As Integer
        For Each sCurrentFormat In sCurrentFormats
            sCurrFormatName = Regex.Match(sCurrentFormat, "(.*?){").Groups(1).Value
            ' Entries are matched against the name at nSelectedIndex2, so editing the combo text
            ' and saving renames the stored entry. Every entry with that old name receives the
            ' same new body.
            If sCurrFormatName = cmbImportFormat.Items(nSelectedIndex2) Then
                sCurrFormatName = cmbImportFormat.Text
                ' The guard stops the item rename from reloading tbRegexes.
                bInternalImportFormatChange = True
                cmbImportFormat.Items(nSelectedIndex2) = cmbImportFormat.Text
                bInternalImportFormatChange = False
                iCount = tbRegexes.Lines.Count - 1
                If iCount > 10 Then
                    iCount = 10
                End If
                ' An empty text box is stored as "{}".
                If iCount < 0 Then
                    sCurrFormatName = sCurrFormatName & "{}"
                Else
                    sCurrFormatName = sCurrFormatName & "{"
                    For K = 0 To iCount
                        sCurrFormatName = sCurrFormatName & tbRegexes.Lines(K) & ","
                    Next
                    ' Removes the trailing comma left by the loop.
                    sCurrFormatName = Mid(sCurrFormatName, 1, Len(sCurrFormatName) - 1)
                    sCurrFormatName = sCurrFormatName & "}"
                End If
                If sCurrentFormatStr = "" Then
                    sCurrentFormatStr = sCurrFormatName
                Else
                    sCurrentFormatStr = sCurrentFormatStr & "/" & sCurrFormatName
                End If

            Else
                If sCurrentFormatStr = "" Then
                    sCurrentFormatStr = sCurrentFormat
                Else
                    sCurrentFormatStr = sCurrentFormatStr & "/" & sCurrentFormat
                End If

            End If
        Next
        My.Settings.ImportFormat = sCurrentFormatStr
        My.Settings.Save()

    End Sub

    Private Sub lblRemoveImportFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRemoveImportFormat.Click
        Dim sCurrentFormatStr As String
        Dim sCurrentFormats As String()
        Dim sCurrentFormat As String
        Dim sCurrFormatName As String
        sCurrentFormatStr = My.Settings.ImportFormat.ToString
        sCurrentFormats = Regex.Split(sCurrentFormatStr, "/")
        sCurrentFormatStr = ""
        Dim K As Integer
        ' Drops every stored entry whose name equals the combo text, but removes only the first
        ' matching combo item.
        For Each sCurrentFormat In sCurrentFormats
            sCurrFormatName = Regex.Match(sCurrentFormat, "(.*?){").Groups(1).Value
            If sCurrFormatName <> cmbImportFormat.Text Then
                If sCurrentFormatStr = "" Then
                    sCurrentFormatStr = sCurrentFormat
                Else
                    sCurrentFormatStr = sCurrentFormatStr & "/" & sCurrentFormat
                End If


            End If
        Next
        My.Settings.ImportFormat = sCurrentFormatStr
        My.Settings.Save()
        For K = 0 To cmbImportFormat.Items.Count - 1
            If cmbImportFormat.Items(K) = cmbImportFormat.Text Then
                cmbImportFormat.Items.RemoveAt(K)
                Exit For
            End If
        Next
        ' Selects the first remaining format when none is selected; that selection loads its
        ' lines.
        If cmbImportFormat.SelectedIndex < 0 AndAlso cmbImportFormat.Items.Count > 0 Then
            cmbImportFormat.SelectedIndex = 0

        End If
    End Sub

    Private Sub TestImportFormat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub lblAddImportFormat_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAddImportFormat.MouseDown, lblSaveImportFormat.MouseDown, lblRemoveImportFormat.MouseDown
        ' Colours a format label while it is pressed.
        sender.backcolor = Color.OrangeRed
    End Sub

    Private Sub lblAddImportFormat_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAddImportFormat.MouseUp, lblSaveImportFormat.MouseUp, lblRemoveImportFormat.MouseUp
        sender.backcolor = Color.Transparent

    End Sub
End Class
