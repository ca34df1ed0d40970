' Converts citation fields in the active Word document into FS.CITE fields, or EN.CITE ones when
' that target is chosen, using citation formats kept as one settings string. That string holds
' entries separated by "/", each a name followed by comma-separated patterns in braces. The combo
' box handler shows one entry's patterns, and ImportFormat parses up to eleven entries and tests
' them against each field's code. XX2FS splits a matching field into references, Extractor pulls
' out each bibliographic piece by tag name or regex, and RemoveXML strips leftover tags. Both
' document-wide passes switch revision tracking off and restore it when done.
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region "Import References"

    ''' <summary>
    ''' Searches a folder tree depth-first for a file whose name, without its last extension, equals
    ''' sFileName, and returns the full path or "" when nothing matches. Subfolders are searched
    ''' before this folder's own files, so a deeper match wins over one at this level. The greedy
    ''' (.*)\. keeps everything up to the last dot, so "report.final.docx" gives "report.final".
    ''' </summary>
    Private Function CheckDir(ByVal sFileName As String, ByVal oDir As System.IO.DirectoryInfo) As String
        Try
            CheckDir = ""
            Dim iDirCount As Integer
            Dim oInitialSubDirs As System.IO.DirectoryInfo()

            Dim sSubDirFile As String
            'loop through all subdirs
            oInitialSubDirs = oDir.GetDirectories
            For iDirCount = 0 To oInitialSubDirs.Length - 1
                sSubDirFile = CheckDir(sFileName, oInitialSubDirs(iDirCount))
                If sSubDirFile <> "" Then
                    CheckDir = sSubDirFile
                    Exit Function
                End If
            Next
            Dim oInitialSubFiles As System.IO.FileInfo() = oDir.GetFiles("*.*")
            For Each oInitialSubDirsFile As System.IO.FileInfo In oInitialSubFiles
                If Regex.Match(oInitialSubDirsFile.Name, "(.*)\.").Groups(1).Value = sFileName Then
                    CheckDir = oInitialSubDirsFile.FullName
                    Exit Function
                End If
            Next
        Catch ex As Exception
            ' Any failure, such as a folder that cannot be listed, abandons the whole search at
            ' this level and returns "".
            MyLog("Error...CheckDir")
            CheckDir = ""
        End Try
    End Function
    ''' <summary>
    ''' Fills tbImportFormat with the patterns of the stored format whose name equals the combo
    ''' text, one comma-separated piece per line. The name is the text before the first "{" and the
    ''' patterns lie between the first "{" and the next "}", so "X{a,b}" shows the lines "a" and
    ''' "b". While bInternalImportFormatChange is set, nothing is loaded and nSelectedIndex2 is left
    ''' unchanged.
    ''' </summary>
    Private Sub cmbImportFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbImportFormat.SelectedIndexChanged
        Try
            If Not bInternalImportFormatChange Then
                Dim sImportFormats As String = My.Settings.ImportFormat.ToString()
                Dim sImportFormat() As String = Regex.Split(sImportFormats, "/")
                For Each sFormat As String In sImportFormat
                    Dim sName = Regex.Match(sFormat, "(.*?){").Groups(1).Value
                    If sName = cmbImportFormat.Text Then
                        sFormat = Regex.Match(sFormat, "{(.*?)}").Groups(1).Value
                        tbImportFormat.Lines = Regex.Split(sFormat, ",")
                        Exit For
                    End If
                Next
                ' Recorded even when no stored name matched the combo text.
                nSelectedIndex2 = cmbImportFormat.SelectedIndex
            End If
        Catch ex As Exception
            MyLog("Error...cmbImportFormat_SelectedIndexChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Tries every stored format on each field. ImportFormat replaces the track-revisions value
    ''' passed in with a fresh read.
    ''' </summary>
    Private Sub lblTryAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTryAll.Click
        ImportFormat(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub
    ''' <summary>
    ''' Normalizes EN data fields across the whole document first, then converts fields using only
    ''' the format chosen in cmbImportFormat.
    ''' </summary>
    Private Sub lblExcecuteImportFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblExcecuteImportFormat.Click
        NormalizeENDataFields(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        ImportFormat(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions, False)
    End Sub
    ''' <summary>
    ''' Rewrites each field of the active document whose code a stored format can parse and clears
    ''' its highlight, and highlights unconverted fields in yellow. With bAll True, formats are
    ''' tried in stored order and the first that succeeds wins. With bAll False, only the format
    ''' named in cmbImportFormat is tried.
    ''' </summary>
    Sub ImportFormat(ByVal _bTrackRev As Boolean, Optional ByVal bAll As Boolean = True)
        Dim oDoc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        ' Overwritten with the document's current setting so the Finally block restores exactly
        ' what was there before tracking was switched off.
        _bTrackRev = oDoc.TrackRevisions
        oDoc.TrackRevisions = False
        Try
            Dim bMatch As Boolean
            Dim iSelectedItem As Integer

            ' Eleven slots, indices 0 to 10, one per stored format; entries after the eleventh in
            ' the settings string are ignored.
            Dim sKey(10) As String
            Dim sSep(10) As String
            ' Regex options for each piece of each format, filled by SplitCodeType2 from the
            ' number after "|" in that piece.
            Dim _iA(10) As Text.RegularExpressions.RegexOptions
            Dim _iY(10) As Text.RegularExpressions.RegexOptions
            Dim _iT(10) As Text.RegularExpressions.RegexOptions
            Dim _iV(10) As Text.RegularExpressions.RegexOptions
            Dim _iP(10) As Text.RegularExpressions.RegexOptions
            Dim _iJ(10) As Text.RegularExpressions.RegexOptions
            Dim _iPM(10) As Text.RegularExpressions.RegexOptions
            Dim _iAL(10) As Text.RegularExpressions.RegexOptions
            Dim _iAs(10) As Text.RegularExpressions.RegexOptions

            With oDoc
                Dim sA(10) As String
                Dim sT(10) As String
                Dim sY(10) As String
                Dim sV(10) As String
                Dim sP(10) As String
                Dim sJ(10) As String
                Dim sPM(10) As String
                Dim sAL(10) As String
                Dim sAs(10) As String
                Dim sImportFormats As String = My.Settings.ImportFormat.ToString()
                Dim sImportFormat() As String = Regex.Split(sImportFormats, "/")
                ' Stays -1 when no stored name equals the combo text.
                iSelectedItem = -1
                Dim i As Integer
                For i = 0 To 11 - 1
                    If i < sImportFormat.Count Then
                        Dim sFormat As String = sImportFormat(i)
                        Dim sName = Regex.Match(sFormat, "(.*?){").Groups(1).Value
                        If sName = cmbImportFormat.Text Then
                            iSelectedItem = i
                        End If
                        sFormat = Regex.Match(sFormat, "{(.*?)}").Groups(1).Value
                        ' Piece order inside the braces is key regex, separator regex, author,
                        ' year, title, volume, pages, PMID, journal, author list and author tag.
                        ' So index 7 feeds the PMID arrays and 8 the journal arrays. An entry with
                        ' fewer than eleven pieces fails on indexing, and the outer Catch ends the
                        ' whole run.
                        Dim sFormats() As String = Regex.Split(sFormat, ",")
                        sKey(i) = sFormats(0)
                        sSep(i) = sFormats(1)
                        sA(i) = ""
                        SplitCodeType2(sFormats(2), sA(i), _iA(i))
                        sY(i) = ""
                        SplitCodeType2(sFormats(3), sY(i), _iY(i))
                        sT(i) = ""
                        SplitCodeType2(sFormats(4), sT(i), _iT(i))
                        sV(i) = ""
                        SplitCodeType2(sFormats(5), sV(i), _iV(i))
                        sP(i) = ""
                        SplitCodeType2(sFormats(6), sP(i), _iP(i))
                        sPM(i) = ""
                        SplitCodeType2(sFormats(7), sPM(i), _iPM(i))
                        sJ(i) = ""
                        SplitCodeType2(sFormats(8), sJ(i), _iJ(i))
                        sAL(i) = ""
                        SplitCodeType2(sFormats(9), sAL(i), _iAL(i))
                        sAs(i) = ""
                        SplitCodeType2(sFormats(10), sAs(i), _iAs(i))
                    Else
                        Exit For
                    End If
                Next
                ' Index of the last parsed format. With three formats the loop exits at i = 3,
                ' giving 2; with all eleven it runs out at i = 11, giving 10.
                Dim iCount As Integer = i - 1

                For Each fld As Word.Field In oDoc.Fields
                    ' Normalized first so EN data fields are matched in their rewritten code;
                    ' tracking is already off here.
                    NormalizeENDataFields2(fld)
                    If Not IsNothing(fld.Code.Text) Then
                        Dim sText As String = fld.Code.Text
                        If bAll Then
                            bMatch = False
                            For i = 0 To iCount
                                ' Each format starts from the field's own code, which a failed one rewrites.
                                sText = fld.Code.Text
                                ' The key regex only picks candidate formats. XX2FS must also
                                ' succeed, or the next format is tried.
                                If Regex.IsMatch(sText, sKey(i)) Then
                                    If XX2FS( _
                                    sText, sSep(i), _
                                    sA(i), _iA(i), _
                                    sY(i), _iY(i), _
                                    sT(i), _iT(i), _
                                    sV(i), _iV(i), _
                                    sP(i), _iP(i), _
                                    sPM(i), _iPM(i), _
                                    sJ(i), _iJ(i), _
                                    sAL(i), _iAL(i), _
                                    sAs(i), _iAs(i)) Then
                                        ' XX2FS has by now replaced sText with the sDB entries it
                                        ' collected, so the new field code wraps those entries
                                        ' rather than the old citation text.
                                        sText = " ADDIN FS.CITE <FSCite>" & sText & "</FSCite>"
                                        If cmbToFormat.Text = "EN" Then
                                            ' Only the ADDIN keyword changes; "FSCite" in the tags
                                            ' does not fit the case-sensitive pattern.
                                            sText = Regex.Replace(sText, "FS.CITE", "EN.CITE")
                                            FS2EN(sText)
                                        End If
                                        fld.Code.Text = sText
                                        fld.Result.HighlightColorIndex = Word.WdColorIndex.wdNoHighlight
                                        bMatch = True
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Every field whose code no format converts is marked, including
                            ' fields that are not citations at all.
                            If Not bMatch Then
                                fld.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                            End If
                        Else
                            ' Relies on iSelectedItem from the name match above. At -1 the index
                            ' is out of range, and the outer Catch ends the pass for all remaining
                            ' fields.
                            If Regex.IsMatch(sText, sKey(iSelectedItem)) Then
                                If XX2FS( _
                                sText, sSep(iSelectedItem), _
                                sA(iSelectedItem), _iA(iSelectedItem), _
                                sY(iSelectedItem), _iY(iSelectedItem), _
                                sT(iSelectedItem), _iT(iSelectedItem), _
                                sV(iSelectedItem), _iV(iSelectedItem), _
                                sP(iSelectedItem), _iP(iSelectedItem), _
                                sPM(iSelectedItem), _iPM(iSelectedItem), _
                                sJ(iSelectedItem), _iJ(iSelectedItem), _
                                sAL(iSelectedItem), _iAL(iSelectedItem), _
                                sAs(iSelectedItem), _iAs(iSelectedItem)) Then
                                    sText = " ADDIN FS.CITE <FSCite>" & sText & "</FSCite>"
                                    If cmbToFormat.Text = "EN" Then
                                        sText = Regex.Replace(sText, "FS.CITE", "EN.CITE")
                                        FS2EN(sText)
                                    End If
                                    fld.Code.Text = sText
                                    fld.Result.HighlightColorIndex = Word.WdColorIndex.wdNoHighlight
                                Else
                                    ' A key mismatch and a parse failure both leave the field code
                                    ' unchanged and highlighted.
                                    fld.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                                End If
                            Else
                                fld.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            ' An error on any field stops the loop, leaving earlier fields converted and later
            ' ones untouched.
            MyLog("Error...lblExcecuteImportFormat_Click")
        Finally
            oDoc.TrackRevisions = _bTrackRev
        End Try
    End Sub
    ''' <summary>
    ''' Splits a piece such as "Title|17" into a tag name and a RegexOptions value, then turns the
    ''' name into a tag-capture pattern. For example, "Title|17" gives
    ''' "&lt;Title&gt;(.*)&lt;/Title&gt;" with options 17, which is IgnoreCase (1) plus Singleline
    ''' (16). Without "|" the options default to IgnoreCase. Val gives 0, meaning no options, for
    ''' text that is not a number.
    ''' </summary>
    Sub SplitCode(ByVal sInput As String, ByRef sCategory As String, ByRef iOptions As Text.RegularExpressions.RegexOptions)
        Try
            If Regex.IsMatch(sInput, "\|") Then
                sCategory = Regex.Match(sInput, "(.*)\|").Groups(1).Value
                iOptions = Val(Regex.Match(sInput, "\|(.*)").Groups(1).Value)
            Else
                sCategory = sInput
                iOptions = RegexOptions.IgnoreCase
            End If
            sCategory = "<" & sCategory & ">(.*)</" & sCategory & ">"
        Catch ex As Exception
            MyLog("Error...SplitCode")
        End Try
    End Sub
    ''' <summary>
    ''' Does the same split as SplitCode but leaves the name unwrapped. Extractor builds the tag
    ''' pattern itself and also accepts "~" alternatives and raw regexes with a group.
    ''' </summary>
    Sub SplitCodeType2(ByVal sInput As String, ByRef sCategory As String, ByRef iOptions As Text.RegularExpressions.RegexOptions)
        Try
            If Regex.IsMatch(sInput, "\|") Then
                sCategory = Regex.Match(sInput, "(.*)\|").Groups(1).Value
                iOptions = Val(Regex.Match(sInput, "\|(.*)").Groups(1).Value)
            Else
                sCategory = sInput
                iOptions = RegexOptions.IgnoreCase
            End If
        Catch ex As Exception
            MyLog("Error...SplitCodeType2")
        End Try
    End Sub
    ''' <summary>
    ''' Parses one field's citation text with one stored format. sText is ByRef and is rewritten
    ''' even when the result is False, so ImportFormat gives each format the field's own code
    ''' again. The result reflects only the last non-empty piece. On an exception
    ''' it returns whatever was last assigned, or False if nothing was.
    ''' </summary>
    Function XX2FS(ByRef sText As String, ByRef sSep As String, _
    ByRef sA As String, ByRef iA As Text.RegularExpressions.RegexOptions, _
    ByRef sY As String, ByRef iY As Text.RegularExpressions.RegexOptions, _
    ByRef sT As String, ByRef iT As Text.RegularExpressions.RegexOptions, _
    ByRef sV As String, ByRef iV As Text.RegularExpressions.RegexOptions, _
    ByRef sP As String, ByRef iP As Text.RegularExpressions.RegexOptions, _
    ByRef sPM As String, ByRef iPM As Text.RegularExpressions.RegexOptions, _
    ByRef sJ As String, ByRef iJ As Text.RegularExpressions.RegexOptions, _
    ByRef sAL As String, ByRef iAL As Text.RegularExpressions.RegexOptions, _
    ByRef sAs As String, ByRef iAs As Text.RegularExpressions.RegexOptions) As Boolean
        Try
            Dim sAuthorString As String = "", sYear As String = ""
            Dim sTitle As String = "", sJournal As String, _
                sVolume As String = "", sPages As String = "", sPMID As String = "", _
                sStartPage As String = "", sEndPage As String = "", bIssue As Boolean = False

            'split text into substrings by splitter
            Dim sSepPageStart As String = "", sSepPageEnd As String = ""
            ' A pages piece containing "-" names two tags, the start page before the last "-" and
            ' the end page after the first, so "SP-EP" gives "SP" and "EP".
            If Regex.IsMatch(sP, "-") Then
                sSepPageStart = Regex.Match(sP, "(.*)-").Groups(1).Value
                sSepPageEnd = Regex.Match(sP, "-(.*)").Groups(1).Value
            End If
            If Regex.IsMatch(sText, sSep) Then
                ' Drops everything before the first separator match, so the split below starts at
                ' a separator and any text before the first reference is ignored.
                sText = Regex.Match(sText, "(" & sSep & ".*)").Groups(1).Value
                Dim sStrings() As String = Regex.Split(sText, sSep)
                ' From here sText collects the sDB entries for the references found, in piece
                ' order.
                sText = "" 'clean sText

                For Each sString As String In sStrings
                    ' Each piece is one reference, and every bibliographic value is extracted from
                    ' that piece alone.
                    If sString <> "" Then
                        sAuthorString = Extractor(sString, sA, iA) : RemoveXML(sAuthorString) : HTML2Txt(sAuthorString) : sAuthorString = Trim(sAuthorString)
                        ' A missing year becomes "a", so only an empty author or title can make
                        ' the piece fail the check below.
                        sYear = Extractor(sString, sY, iY) : If sYear = "" Then sYear = "a"
                        ' Bracketed notes around the word "comment", with up to six characters on
                        ' either side inside the brackets, are removed from the title.
                        sTitle = Extractor(sString, sT, iT) : RemoveXML(sTitle) : HTML2Txt(sTitle) : sTitle = Regex.Replace(sTitle, "\[.{0,6}comment.{0,6}\]", "")
                        ' Everything from the first "(" to the last ")" is dropped, so "12(3)"
                        ' becomes "12".
                        sVolume = Extractor(sString, sV, iV) : RemoveXML(sVolume) : sVolume = Regex.Replace(sVolume, "\(.*\)", "")
                        If Regex.IsMatch(sP, "-") Then
                            sStartPage = Extractor(sString, sSepPageStart, iP) : RemoveXML(sStartPage)
                            sEndPage = Extractor(sString, sSepPageEnd, iP) : RemoveXML(sEndPage)
                            sPages = ""
                            ' A range is built only when a start page was found. Start "123" and
                            ' end "130" give "123-130", and start "123" with no end gives "123-".
                            If sStartPage <> "" Then
                                sPages = sStartPage & "-" & sEndPage
                            End If
                        Else
                            sPages = Extractor(sString, sP, iP) : RemoveXML(sPages)
                        End If
                        sPMID = Extractor(sString, sPM, iPM) : RemoveXML(sPMID)
                        sJournal = Extractor(sString, sJ, iJ) : RemoveXML(sJournal)
                        ' Dots become spaces before trimming, so "J. Biol. Chem." becomes "J  Biol
                        ' Chem" with doubled inner spaces.
                        sJournal = Regex.Replace(sJournal, "\.", " ") : sJournal = Trim(sJournal) : HTML2Txt(sJournal)

                        Dim sAuths As String = Extractor(sString, sAL, iAL)
                        ' Closing author tags are removed and each opening tag becomes the marker
                        ' "{}{}" before the other tags are stripped. With tag "a",
                        ' "<a>Smith</a><a>Lee</a>" becomes "{}{}Smith{}{}Lee", and the split gives
                        ' "", "Smith" and "Lee". That is why Count - 1, here 2, is passed as the
                        ' author count.
                        sAuths = Regex.Replace(sAuths, "</" & sAs & ">", "", iAs) : sAuths = Regex.Replace(sAuths, "<" & sAs & ">", "{}{}", iAs) : RemoveXML(sAuths)
                        Dim sAuthors() As String = Regex.Split(sAuths, "{}{}", iAs)
                        Dim iIndexDB As Integer = -1

                        AddRef(sAuthorString, sYear, sAuthors, sAuthors.Count - 1, sTitle, sJournal, sVolume, sPages, sPMID, "", "", iIndexDB, "", "", 0)
                        ' iIndexDB starts at -1, and only a non-negative index left after AddRef
                        ' adds that sDB entry to sText.
                        If iIndexDB >= 0 Then
                            sText &= sDB(iIndexDB)
                        End If
                        If sAuthorString = "" Or sYear = "" Or sTitle = "" Then
                            XX2FS = False
                        Else
                            XX2FS = True
                        End If
                    End If
                Next
            Else
                XX2FS = False
            End If
        Catch ex As Exception
            MyLog("Error...XX2FS")
        End Try
    End Function
    Sub RemoveXML(ByRef sText As String)
        'Title = <p>My title</p>. -----> My title
        Try
            ' The lazy .*? ends each match at the next ">", so only the tags go and the text
            ' between them stays. A tag that spans a line break is kept, because "." stops at
            ' "\n".
            sText = Regex.Replace(sText, "<.*?>", "")
        Catch ex As Exception
            MyLog("Error...RemoveXML")
        End Try
    End Sub
    ''' <summary>
    ''' Returns group 1 of the first pattern in sRegex that matches sInput, or "" when none matches
    ''' or an error occurs. A plain name such as "title" becomes "&lt;title&gt;(.*)&lt;/title&gt;",
    ''' and a piece that already holds a parenthesised group is used as the regex itself. "~"
    ''' separates alternatives tried left to right. The tag capture is greedy, so
    ''' "&lt;a&gt;x&lt;/a&gt;&lt;a&gt;y&lt;/a&gt;" yields "x&lt;/a&gt;&lt;a&gt;y", which keeps every
    ''' author tag inside an author-list capture.
    ''' </summary>
    Function Extractor(ByRef sInput As String, ByRef sRegex As String, ByRef iOptions As Text.RegularExpressions.RegexOptions) As String
        Try
            Extractor = ""
            If Regex.IsMatch(sRegex, "~") Then
                Dim sCategories() As String = Regex.Split(sRegex, "~")
                Dim i As Integer
                For i = 0 To sCategories.Count - 1
                    ' A name without a group is wrapped in place, and if the wrapped pattern
                    ' misses, the check below tests it once more before moving on. A piece with a
                    ' group goes straight to that check.
                    If Not Regex.IsMatch(sCategories(i), "\(.*\)") Then
                        sCategories(i) = "<" & sCategories(i) & ">(.*)</" & sCategories(i) & ">"
                        If Regex.IsMatch(sInput, sCategories(i), iOptions) Then
                            Extractor = Regex.Match(sInput, sCategories(i), iOptions).Groups(1).Value
                            Exit For
                        End If
                    End If
                    If Regex.IsMatch(sInput, sCategories(i), iOptions) Then
                        Extractor = Regex.Match(sInput, sCategories(i), iOptions).Groups(1).Value
                        Exit For
                    End If
                Next
            Else
                If Regex.IsMatch(sRegex, "\(.*\)") Then
                    Extractor = Regex.Match(sInput, sRegex, iOptions).Groups(1).Value
                Else
                    Extractor = Regex.Match(sInput, "<" & sRegex & ">(.*)</" & sRegex & ">", iOptions).Groups(1).Value
                End If
            End If
        Catch ex As Exception
            MyLog("Error...Extractor")
            Extractor = ""
        End Try
    End Function
    ''' <summary>
    ''' Rewrites each EN.CITE.DATA field with non-empty Data, and each EN.CITE field that holds a
    ''' nested field, so its code becomes " ADDIN EN.CITE " followed by the data text. In the nested
    ''' case, Data is read from the first nested field, since Word collections start at 1. The
    ''' data's UTF-16 bytes are read back with the system default code page before Utf8PairEvaluator
    ''' runs.
    ''' </summary>
    Public Sub NormalizeENDataFields(ByVal _bTrackRev As Boolean)
        Dim oDoc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        _bTrackRev = oDoc.TrackRevisions
        oDoc.TrackRevisions = False
        Try
            Dim bytes As Byte()
            For Each fld As Word.Field In oDoc.Fields
                If Not IsNothing(fld.Code.Text) Then
                    Dim sText As String = fld.Code.Text
                    Try
                        ' VB's And evaluates both sides, so fld.Data is read for every field. A
                        ' failure on one field only sets Msg.Text, and the loop goes on with the
                        ' next field.
                        If Regex.IsMatch(sText, "ADDIN EN.CITE.DATA") And fld.Data <> "" Then
                            bytes = System.Text.Encoding.Unicode.GetBytes(fld.Data)
                            Dim stxt As String = System.Text.Encoding.Default.GetString(bytes)
                            ' Characters \xC2 and \xC3 are the lead bytes of two-byte UTF-8
                            ' sequences for U+0080 to U+00FF. Each such lead with the character
                            ' after it is handed to Utf8PairEvaluator.
                            stxt = Regex.Replace(stxt, "([\xc2-\xc3].)", AddressOf Utf8PairEvaluator)
                            fld.Code.Text = " ADDIN EN.CITE " & stxt
                        Else
                            ' Also reached by an EN.CITE.DATA field with empty Data, since the
                            ' pattern "ADDIN EN.CITE" matches that code too.
                            If Regex.IsMatch(sText, "ADDIN EN.CITE") And fld.Code.Fields.Count > 0 Then 'EN output from CWYW5
                                bytes = System.Text.Encoding.Unicode.GetBytes(fld.Code.Fields(1).Data)
                                Dim stxt As String = System.Text.Encoding.Default.GetString(bytes)
                                stxt = Regex.Replace(stxt, "([\xc2-\xc3].)", AddressOf Utf8PairEvaluator)
                                fld.Code.Text = " ADDIN EN.CITE " & stxt
                            End If
                        End If
                    Catch ex As Exception
                        Msg.Text = "Error NormalizeENDataFields_1"
                    End Try
                End If
            Next

        Catch ex As Exception
            MyLog("Error...NormalizeENDataFields")
        Finally
            oDoc.TrackRevisions = _bTrackRev
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same rewrite to one field without touching revision tracking, which ImportFormat
    ''' has already switched off. Each branch has its own Catch, so a failure only sets Msg.Text and
    ''' the caller carries on.
    ''' </summary>
    Public Sub NormalizeENDataFields2(ByVal fld As Word.Field)
        Try
            Dim bytes As Byte()
            Dim sText As String = fld.Code.Text
            Try
                If Regex.IsMatch(sText, "ADDIN EN.CITE.DATA") And fld.Data <> "" Then
                    Try
                        bytes = System.Text.Encoding.Unicode.GetBytes(fld.Data)
                        Dim stxt As String = System.Text.Encoding.Default.GetString(bytes)
                        stxt = Regex.Replace(stxt, "([\xc2-\xc3].)", AddressOf Utf8PairEvaluator)
                        fld.Code.Text = " ADDIN EN.CITE " & stxt
                    Catch ex As Exception
                        Msg.Text = "Error NormalizeENDataFields2_2"
                    End Try
                Else
                    If Regex.IsMatch(sText, "ADDIN EN.CITE") And fld.Code.Fields.Count > 0 Then 'EN output from CWYW5
                        Try
                            bytes = System.Text.Encoding.Unicode.GetBytes(fld.Code.Fields(1).Data)
                            Dim stxt As String = System.Text.Encoding.Default.GetString(bytes)
                            stxt = Regex.Replace(stxt, "([\xc2-\xc3].)", AddressOf Utf8PairEvaluator)
                            fld.Code.Text = " ADDIN EN.CITE " & stxt
                        Catch ex As Exception
                            Msg.Text = "Error NormalizeENDataFields2_3"
                        End Try
                    End If
                End If
            Catch ex As Exception
                Msg.Text = "Error NormalizeENDataFields2_1"
            End Try
        Catch ex As Exception
            MyLog("Error...NormalizeENDataFields2")
        End Try
    End Sub
#End Region
End Class
