Imports Microsoft.Office.Interop
Imports Word = Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions

' The Cite Manager members that both parts compile: part 001 has the members beside them but not these.
Partial Public Class CiteManager

    ''' <summary>
    ''' Highlights every place in the document that holds the selected text, in the colour that
    ''' tglColor picks.
    ''' </summary>
    Private Sub btnHighlight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHighlight.Click
        Try
            Dim app As Word.Application = Globals.ThisAddIn.Application
            If IsNothing(app.ActiveDocument) Then Exit Sub
            Dim sFind As String = Trim(app.Selection.Text)
            If sFind = "" Then Exit Sub
            app.Selection.HomeKey(Unit:=6)
            With app.Selection.Find
                .ClearFormatting()
                .Text = sFind
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindStop
                .MatchCase = True
                .MatchWholeWord = True
            End With
            While app.Selection.Find.Execute()
                app.Selection.Range.HighlightColorIndex = clrHighlight
            End While
        Catch ex As Exception
            MyLog("Error...btnHighlight_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Removes every highlight from the document's text.
    ''' </summary>
    Private Sub btnRemoveHighlight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveHighlight.Click
        Try
            If IsNothing(Globals.ThisAddIn.Application.ActiveDocument) Then Exit Sub
            Globals.ThisAddIn.Application.ActiveDocument.Range().HighlightColorIndex = Word.WdColorIndex.wdNoHighlight
        Catch ex As Exception
            MyLog("Error...btnRemoveHighlight_Click")
        End Try
    End Sub

    Private Sub CiteManager_Load(ByVal _
                                 sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sSplit() As String
        Dim sCF As String = My.Settings.CitationFormat.ToString
        ' The setting is a "/"-separated list, so a format name cannot contain "/".
        sSplit = Regex.Split(sCF, "/")
        For Each s As String In sSplit
            ' The name is the text before the first "{". An entry without "{" adds an empty item.
            Dim sFormat As String = Regex.Match(s, "(.*?){").Groups(1).Value
            cmbCitationFormat.Items.Add(sFormat)
        Next
        ' Regex.Split always returns at least one element, so index 0 exists.
        cmbCitationFormat.SelectedIndex = 0
        sCF = My.Settings.ImportFormat.ToString
        sSplit = Regex.Split(sCF, "/")
        For Each s As String In sSplit
            Dim sFormat As String = Regex.Match(s, "(.*?){").Groups(1).Value
            cmbImportFormat.Items.Add(sFormat)
        Next
        cmbImportFormat.SelectedIndex = 0
        ebWebReqTimeOut.Text = My.Settings.WebTimeOut
        tbPDFDLTimeOut.Text = My.Settings.PDFDownloadTimeOut
        tbPubmedWebString.Text = My.Settings.PubmedWebString
        MyLog("started..")
    End Sub

    Private Sub DocumentSelectionInDatabaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DocumentSelectionInDatabaseToolStripMenuItem.Click
        HighlightDoc2DB()
    End Sub

    ''' <summary>
    ''' The value passed for _bTrackRev is replaced at once by the document's own setting, which is
    ''' what gets restored at the end.
    ''' </summary>
    Private Sub UpdateDocAndList(ByVal _bTrackRev As Boolean)
        'utility function to update document's field codes and citation format, and the rtb list box
        Dim k As Integer
        Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        'Save the original value
        _bTrackRev = doc.TrackRevisions
        'Disable Track Revision
        doc.TrackRevisions = False
        ' Tracking stays off for every edit in this block; the outer Finally restores the saved
        ' setting even after an exception is caught and logged.
        Try
            Dim field As Word.Field
            Dim i As Boolean
            Dim j As Integer
            Dim aFieldType(500) As Integer 'the type of a Field object; currently used as 1=citation code, 2=reference list code, 0=other codes

            Dim n As Integer = -1
            ' Each pass walks the fields from the start, because a merge deletes a field and the
            ' enumeration cannot go on over the changed collection. k survives between passes, so
            ' fields before it are only skipped. k is not advanced on a merge, so the merged field
            ' is checked again, and three or more adjacent citations collapse into one over
            ' successive passes.
            Do
                j = 0
                i = False
                For Each field In doc.Fields
                    If Not IsNothing(field.Code.Text) Then
                        If j = k Then
                            'This field is the next field to be checked
                            If Regex.IsMatch(field.Code.Text, ("ADDIN FS.CITE")) Then
                                'Identify field as a citation field
                                aFieldType(k) = 1
                                Dim rNext As Word.Range = field.Result
                                rNext.MoveEnd(Word.WdUnits.wdCharacter, 2)
                                ' Extending the result by two characters reaches a field that
                                ' starts right after this one. Fields(1) must be this field
                                ' itself, so that Fields(2), if present, is the immediate
                                ' neighbour.
                                If field.Result.Start = rNext.Fields(1).Result.Start Then
                                    'if the range directly after this field also contains field codes then these should be combined
                                    'this happens if you add a new citation next to an existing one, if the new citation contains a reference which is in the existing citation then they can be combined
                                    If rNext.Fields.Count > 1 Then
                                        Dim fieldThis As String = field.Code.Text
                                        Dim fieldNext As String = rNext.Fields(2).Code.Text
                                        If Regex.IsMatch(fieldNext, ("ADDIN FS.CITE")) Then
                                            'the next field code is also a citation code
                                            'don't need the <FSCite> </FSCite> tags
                                            fieldNext = Regex.Match(fieldNext, ("ADDIN FS.CITE <FSCite>(.*)</FSCite>")).Groups(1).Value
                                            'NB fieldThis will now be a concatenation of the previous field code and the new field code
                                            CombineFieldCodes(fieldThis, fieldNext)
                                            field.Code.Text = fieldThis
                                            rNext.Fields(2).Delete()
                                            ' Exit For is needed after the delete: the loop
                                            ' restarts with i set instead of enumerating a
                                            ' collection that has lost an element.
                                            i = True
                                            Exit For
                                        End If
                                    End If
                                End If

                                k = k + 1
                                j = j + 1 'this field is/contains the next citation
                            ElseIf Regex.IsMatch(field.Code.Text, ("ADDIN FS.REFLIST")) Then
                                'field is a reference list
                                'there are two type of reference list - either contains reference results as plain text or the codes to update the list
                                If Not Regex.IsMatch(field.Result.Text, ("\w")) Then
                                    'the field contains no text, so is the marker for the complete reference
                                    'if any text were detected then this would be a legacy field, a left-over of the plain text list
                                    'do nothing, and start ordering the legacy list at the location of this marker
                                    aFieldType(k) = 2
                                    k = k + 1
                                    j = j + 1 'this is a reference list, don't alter
                                Else
                                    'this is a legacy code, so remove so that we can start the reference ordering from this position
                                    field.Delete()
                                End If
                            Else
                                aFieldType(k) = 0
                            End If
                        Else
                            j = j + 1
                        End If
                    End If
                Next
            Loop While i

            bInternalChange = False
            ' List refresh is held while item texts are rewritten; the inner Finally always
            ' releases it and redraws.
            clbDatabase.bHoldRefresh = True

            Try
                ' Old labels are stripped so numbering restarts from the order of citations in the
                ' document. Example: "3-[2001 Smith] Title" and "<Smith 2001>-[2001 Smith] Title"
                ' both become "[2001 Smith] Title".
                For k = 0 To clbDatabase.Items.Count - 1
                    Dim sItem As String = clbDatabase.GetText(k)
                    sItem = Regex.Replace(sItem, "^\d+-", "")
                    sItem = Regex.Replace(sItem, "<.*?>-", "")
                    clbDatabase.SetText(k, sItem)
                Next
                GetReferencesFromDocument(_bTrackRev)

                k = 0
                Dim sCodeText As String = ""
                Dim nFields As Integer = 0
                Dim aInText(50) As String
                Dim sText As String = ""
                Dim aInTextN(50) As Integer

                ' Pads the format box so Lines(1) to Lines(3) always exist. Lines(1) and Lines(2)
                ' yield the text between the first "<" and the last ">"; Lines(3) is used as is.
                If tbCitationFormat.Lines.Count < 4 Then tbCitationFormat.Text = tbCitationFormat.Text & vbCrLf & vbCrLf & vbCrLf
                Dim sCitationType As String = Regex.Match(tbCitationFormat.Lines(1), "<(.*)>").Groups(1).Value
                Dim sInTextCitationTypeBefore As String = Regex.Match(tbCitationFormat.Lines(2), "<(.*)>").Groups(1).Value
                Dim sInTextCitationTypeAfter As String = tbCitationFormat.Lines(3)
                If sCitationType = "" Then sCitationType = "^N"
                If sInTextCitationTypeBefore = "" Then sInTextCitationTypeBefore = sCitationType

                Dim aFieldRef(999) As String, aFieldRefFormattedText(999) As String, aStrArray(999) As String, aRefOrder(999) As String

                Dim sYear As String, sFirstAuthor As String
                Dim aMedCiteText() As String, sMedCiteText As String
                Dim nAU1 As Integer
                Dim iRef As Integer
                Dim sFieldRtf As String
                Dim sSpacer As String
                'reorder the citation codes, and produce formatted references for inclusion in the reference list
                For k = 1 To doc.Fields.Count
                    field = doc.Fields(k)
                    If Not IsNothing(field.Code.Text) Then

                        sCodeText = field.Code.Text ' strip off the FS code instructions from the field, break into separate citation codes, and get the first author, year and title (if any) from each
                        If Regex.IsMatch(sCodeText, "<MedCite") Then
                            ' Drops everything before the first "<MedCite"; the split then leaves
                            ' an empty first piece, which is skipped below.
                            sCodeText = Regex.Match(sCodeText, "(<MedCite.*)").Groups(1).Value
                            aMedCiteText = Regex.Split(sCodeText, "<MedCite")
                            nAU1 = 0
                            For Each sMedCiteText In aMedCiteText
                                If sMedCiteText <> "" Then
                                    sMedCiteText = "<MedCite" & Regex.Replace(sMedCiteText, "</FSCite>", "") '</FSCite> needs to be removed from the last citation of a multiple field citation
                                    sFirstAuthor = Regex.Match(sMedCiteText, ("<AU1>(.*)</AU1>")).Groups(1).Value
                                    If Regex.IsMatch(sFirstAuthor, (",")) Then
                                        ' Keeps only the part before the first comma, e.g. "Smith,
                                        ' J" becomes "Smith".
                                        sFirstAuthor = Regex.Match(sFirstAuthor, ("(.*?),")).Groups(1).Value
                                    End If
                                    sYear = Regex.Match(sMedCiteText, ("<YR>(.*)</YR>")).Groups(1).Value
                                    Dim sTitle As String = Regex.Match(sMedCiteText, "<TI>(.*)</TI>").Groups(1).Value
                                    ' Builds the "[year author] title" text a list item contains.
                                    ' InStr still matches after a "n-" or "<tag>-" prefix has been
                                    ' added to the item.
                                    Dim sSearch As String = "[" & sYear & " " & sFirstAuthor & "] " & sTitle
                                    For iRef = 0 To clbDatabase.Items.Count
                                        Dim sValue As String = clbDatabase.GetText(iRef)
                                        If InStr(sValue, sSearch) <> 0 Then
                                            If sInTextCitationTypeBefore = "N" Then
                                                ' In numeric mode a reference keeps the number it
                                                ' got on its first citation in document order, so
                                                ' repeated citations share it. Example: fields
                                                ' citing A, then B and A, collect "/1" and "/2/1".
                                                If Regex.IsMatch(sValue, "^(\d+)-(<|\[)") Then
                                                    'this citation was already in the reference list, so is not included in aStrArray()
                                                    aFieldRef(k) = aFieldRef(k) & "/" & Regex.Match(sValue, "^(\d+)-(<|\[)").Groups(1).Value
                                                Else
                                                    nFields = nFields + 1
                                                    'a citation not in the reference list, so add...
                                                    sSpacer = Format(nFields, "")
                                                    aFieldRef(k) = aFieldRef(k) & "/" & sSpacer
                                                    clbDatabase.SetText(iRef, sSpacer & "-" & sValue)
                                                    aStrArray(nFields) = sSpacer
                                                    aFieldRefFormattedText(nFields) = FormattedRef(iRef)
                                                End If
                                            Else
                                                'entry is already in list
                                                If Regex.IsMatch(sValue, "^(.*?)-(<|\[)") Then
                                                    aFieldRef(k) = aFieldRef(k) & "/" & Regex.Match(sValue, ("^(<.{2,}>)-")).Groups(1).Value
                                                Else
                                                    Dim sText1 As String
                                                    If sInTextCitationTypeBefore <> "" Then
                                                        sText1 = InTextFormattedRef(iRef, sInTextCitationTypeBefore)
                                                    Else
                                                        sText1 = InTextFormattedRef(iRef, sCitationType)
                                                    End If
                                                    nFields = nFields + 1
                                                    clbDatabase.SetText(iRef, "<" & sText1 & ">-" & sValue)
                                                    aFieldRef(k) = aFieldRef(k) & "/<" & sText1 & ">"
                                                    aStrArray(nFields) = sText1
                                                    'the formatted reference will initially take the form-- <<sText1>> - prefix plus all subnodes
                                                    'this allows for easily making changes to the prefix when 1) replacing the ref numbering with the final numbers, and 2) further altering the prefix
                                                    aFieldRefFormattedText(nFields) = FormattedRef(iRef)
                                                    ' Every "<>" in the FormattedRef output is replaced
                                                    ' with the tag followed by " - ".
                                                    aFieldRefFormattedText(nFields) = Regex.Replace(aFieldRefFormattedText(nFields), "<>", sText1 & " - ")
                                                End If
                                            End If
                                            Exit For ' stop when value has been found
                                        End If
                                    Next

                                End If
                            Next
                        End If
                    End If

                Next

                bInternalChange = True

                If sInTextCitationTypeAfter = "" Then sInTextCitationTypeAfter = "N"

                ' aRefOrder starts as the identity, so after the paired sort aRefOrder(p) gives
                ' the first-appearance index of the reference now at position p. aStrArray(0) is
                ' Nothing, which sorts before any string, so it stays at 0. Example: "Smith 2001"
                ' (1) and "Adams 1999" (2) sort to aRefOrder(1)="2", aRefOrder(2)="1".
                For k = 0 To nFields + 1
                    aRefOrder(k) = CStr(k)
                Next

                If sCitationType = "N" Then
                    If sInTextCitationTypeBefore = "N" Then
                        For k = 1 To doc.Fields.Count
                            If Not IsNothing(aFieldRef(k)) Then
                                aFieldRef(k) = Regex.Replace(aFieldRef(k), "<|>", "")
                                FixsFieldRef(aFieldRef(k), sCitationType)
                                sFieldRtf = FormattedTotalRefInText(aFieldRef(k)) 'get the rtf text, ready for placing
                                sFieldRtf = "{\rtf1\ansi\plain " + sFieldRtf + "}"
                                ' The RTF reaches the document through the clipboard, so this
                                ' replaces whatever the user had copied.
                                Clipboard.SetData(DataFormats.Rtf, sFieldRtf)
                                doc.Fields(k).Result.Paste()
                                doc.Fields(k).Result.Text = LTrim(doc.Fields(k).Result.Text)
                            End If
                        Next
                        For k = 1 To nFields
                            sText = sText + "\par " & Format(k, "") & ".\tab0" + aFieldRefFormattedText(k)
                        Next
                    Else
                        'First, order the aStrArray and aRefOrder arrays in ascending order of the in-text labels
                        Array.Sort(aStrArray, aRefOrder, 0, nFields + 1)
                        'Now that aStrArray() is sorted, each label in the field references can be replaced by its position in the list
                        For k = 1 To doc.Fields.Count
                            If Not IsNothing(aFieldRef(k)) Then
                                For j = 1 To nFields
                                    ' Each "<tag>" becomes the tag's sorted position, e.g.
                                    ' "/<Smith 2001>/<Adams 1999>" becomes "/2/1".
                                    aFieldRef(k) = Regex.Replace(aFieldRef(k), "<" + Regex.Escape(aStrArray(j)) + ">", Format(j, ""))

                                Next
                                For iRef = 0 To clbDatabase.Items.Count - 1
                                    'look for the next instance of <representing the N-th frf record>
                                    Dim sData1 As String
                                    sData1 = clbDatabase.GetText(iRef)
                                    For j = 1 To nFields
                                        ' List items get the same positions, so the list box
                                        ' matches the numbers in the text.
                                        If InStr(sData1, aStrArray(j)) <> 0 Then
                                            'this is a match, so change the data in clbDatabase
                                            clbDatabase.SetText(iRef, Regex.Replace(clbDatabase.GetText(iRef), "<" & Regex.Escape(aStrArray(j)) & ">", Format(j, "")))
                                            Exit For
                                        End If

                                    Next
                                Next
                                FixsFieldRef(aFieldRef(k), sCitationType)
                                sFieldRtf = FormattedTotalRefInText(aFieldRef(k)) 'get the rtf text, ready for placing
                                sFieldRtf = "{\rtf1\ansi\plain " + sFieldRtf + "}"
                                Clipboard.SetData(DataFormats.Rtf, sFieldRtf)
                                doc.Fields(k).Result.Paste()
                            End If
                        Next
                        For k = 1 To nFields
                            ' aRefOrder maps the list position back to the index under which the
                            ' formatted reference was stored.
                            sText = sText + "\par " & Format(k, "") & ".\tab0" & aFieldRefFormattedText(CInt(aRefOrder(k)))
                        Next

                    End If
                Else
                    Array.Sort(aStrArray, aRefOrder, 0, nFields + 1)
                    For k = 1 To doc.Fields.Count
                        If Not IsNothing(aFieldRef(k)) Then
                            aFieldRef(k) = Regex.Replace(aFieldRef(k), "<|>", "")
                            FixsFieldRef(aFieldRef(k), sCitationType)
                            sFieldRtf = FormattedTotalRefInText(aFieldRef(k)) 'get the rtf text, ready for placing
                            sFieldRtf = "{\rtf1\ansi\plain " + sFieldRtf + "}"
                            Clipboard.SetData(DataFormats.Rtf, sFieldRtf)
                            doc.Fields(k).Result.Paste()
                        End If
                    Next
                    For k = 1 To nFields
                        sText = sText + "\par " & aFieldRefFormattedText(CInt(aRefOrder(k)))
                    Next

                End If
                If sText <> "" Then
                    sText = "{\rtf1\ansi\plain " + sText & "}" 'make the text for the reflist in the rtf format

                    'change the text of the reflist
                    Clipboard.SetData(DataFormats.Rtf, sText)
                    ' Only the first reflist field receives the list.
                    Dim bIsReflistFieldThere As Boolean = False
                    For Each field In doc.Fields
                        If Not IsNothing(field.Code.Text) Then
                            If Regex.IsMatch(field.Code.Text, ("ADDIN FS.REFLIST")) Then
                                bIsReflistFieldThere = True
                                field.Result.Paste()
                                Exit For
                            End If
                        End If
                    Next
                    If bIsReflistFieldThere = False Then

                        'there is no reflist field, so add one at the end of the doc
                        Dim r As Word.Range = doc.Range()
                        ' Collapses the range to the end of the document. The field is created as
                        ' IncludeText, then its code is rewritten to "ADDIN FS.REFLIST" so the
                        ' next run finds it by the same match.
                        r.Start = r.End
                        Dim f As Word.Field = r.Fields.Add(r, Word.WdFieldType.wdFieldIncludeText)
                        f.Result.Text = " "
                        f.Code.Text = "ADDIN FS.REFLIST"
                        f.ShowCodes = False
                        f.Result.Font.Bold = 0
                        doc.Fields.Update()
                        f.Result.Paste()
                    End If
                End If

            Finally
                clbDatabase.bHoldRefresh = False
                clbDatabase.Refresh()
            End Try

        Catch ex As Exception
            MyLog("Error...UpdateDocAndList")
        Finally
            'Show changes
            doc.TrackRevisions = _bTrackRev
        End Try
    End Sub

    ''' <summary>
    ''' Maps tag names case-sensitively and keeps the slash of closing tags. Unknown tags are
    ''' returned unchanged.
    ''' </summary>
    Private Function FS2ENEvaluator(ByVal m As Match) As String
        Dim s As String
        Try
            s = m.Groups(2).Value

            Select Case s
                Case "FSCite"
                    Return m.Groups(1).Value & "EndNote>"
                Case "AU1"
                    Return m.Groups(1).Value & "Author>"
                Case "AU"
                    Return m.Groups(1).Value & "author>"
                Case "YR"
                    Return m.Groups(1).Value & "Year>"
                Case "TI"
                    Return m.Groups(1).Value & "title>"
                Case "JN"
                    Return m.Groups(1).Value & "full-title>"
                Case "AUS"
                    Return m.Groups(1).Value & "authors>"
                Case "PG"
                    Return m.Groups(1).Value & "pages>"
                Case "VO"
                    Return m.Groups(1).Value & "volume>"
                Case "MedCite"
                    Return m.Groups(1).Value & "Cite>"

                Case Else
                    Return m.Groups(0).Value
            End Select

        Catch ex As Exception
            MyLog("Error...FS2ENEvaluator")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the list index of a matching entry, or -1. Adding a new entry still returns -1.
    ''' </summary>
    Function AddRef2DBList(ByRef sRef As String, Optional ByVal bForceUpdate As Byte = 0, Optional ByVal sRefText As String = "") As Integer

        Try
            AddRef2DBList = -1

            Dim sAuthor As String
            sAuthor = Regex.Match(sRef, "<AU1>(.*)</AU1>").Groups(1).Value
            ' "Smith, J" becomes "Smith", matching the author part of the list key.
            If Regex.IsMatch(sAuthor, ",") Then
                sAuthor = Regex.Match(sAuthor, "(.*?),").Groups(1).Value
            End If
            Dim sYear As String
            sYear = Regex.Match(sRef, "<YR>(.*)</YR>").Groups(1).Value


            Dim sTitle As String
            sTitle = Regex.Match(sRef, "<TI>(.*)</TI>").Groups(1).Value

            If sRefText <> "" Then
                ' If sRefText has any non-digit it is searched in the visible list text; an
                ' all-digit value is searched in the raw sDB entries. sDB is indexed in step with
                ' clbDatabase.
                If Regex.IsMatch(sRefText, "\D+") Then
                    For i As Integer = 0 To clbDatabase.Items.Count - 1
                        If InStr(clbDatabase.GetText(i), sRefText) Then
                            AddRef2DBList = i
                            Exit For
                        End If
                    Next
                Else

                    For i As Integer = 0 To clbDatabase.Items.Count - 1

                        If InStr(sDB(i), sRefText) Then
                            AddRef2DBList = i
                            Exit For
                        End If
                    Next
                End If
            Else
                Dim sSearchText As String
                ' Same "[year author] title" key as the list text, with the title's final period
                ' dropped so both forms match.
                sSearchText = "[" & sYear & " " & sAuthor & "] " & Regex.Replace(sTitle, "\.\z", "")
                For i As Integer = 0 To clbDatabase.Items.Count - 1

                    If InStr(clbDatabase.GetText(i), sSearchText) Then
                        AddRef2DBList = i

                        Exit For
                    End If

                Next
            End If


            Dim sVolume, sPages, sPMID, sJournal, sAuthorList, sNotes, sHead As String

            sVolume = Regex.Match(sRef, "<VO>(.*)</VO>").Groups(1).Value
            sPages = Regex.Match(sRef, "<PG>(.*)</PG>").Groups(1).Value
            sPMID = Regex.Match(sRef, "<PMID>(.*)</PMID>").Groups(1).Value
            sJournal = Regex.Match(sRef, "<JN>(.*)</JN>").Groups(1).Value
            sAuthorList = Regex.Match(sRef, "<AUS>(.*)</AUS>").Groups(1).Value
            sAuthorList = Regex.Replace(sAuthorList, "</AU>", "")

            ' Same convention as in EN2FS: an empty first entry, then one entry per author.
            Dim uarray() As String = Regex.Split(sAuthorList, "<AU>")


            sNotes = Regex.Match(sRef, "<Notes>(.*)</Notes>").Groups(1).Value
            sHead = Regex.Match(sRef, "<Head>(.*)</Head>").Groups(1).Value

            If AddRef2DBList < 0 Then

                AddRef(sAuthor, sYear, uarray, uarray.Count - 1, _
                            sTitle, sJournal, sVolume, sPages, sPMID, "", "", _
                            -2, sNotes, sHead, 0)
            ElseIf bForceUpdate Then


                ' A forced update passes empty notes and head.
                AddRef(sAuthor, sYear, uarray, uarray.Count - 1, _
                            sTitle, sJournal, sVolume, sPages, sPMID, "", "", _
                            AddRef2DBList, "", "", bForceUpdate)
            End If

        Catch ex As Exception
            MyLog("Error...AddRef2DBList")
            AddRef2DBList = -1
        End Try

    End Function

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
            Dim wordApp As word.Application = Globals.ThisAddIn.Application
            Dim myDoc As word.Document = wordApp.ActiveDocument

            If sAU1 = "" Then : sAU1 = "NoAuthors" : End If
            ' Keeps everything before the last comma and drops its spaces, e.g. "van der Berg, J"
            ' becomes "vanderBerg", so the surname stays one word for the author sort.
            If InStr(sAU1, ",") Then : sAU1 = Regex.Match(sAU1, "(.*),").Groups(1).Value : sAU1 = Regex.Replace(sAU1, " ", "") : End If
            ' Keeps the text before the first space, e.g. "Smith JA" becomes "Smith".
            If Regex.IsMatch(sAU1, " ") Then : sAU1 = Regex.Match(sAU1, "(.*?),? ").Groups(1).Value : End If

            Dim nn As Integer
            Dim sFirstInit As String = ""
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
                clbDatabase.SetProperty(clbDatabase.Items.Count - 1, pHighlight, cHighlight)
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
                    clbDatabase.SetProperty(clbDatabase.Items.Count - 1, pHighlight, cHighlight)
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
                    clbDatabase.SetProperty(clbDatabase.Items.Count - 1, pHighlight, cHighlight)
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
                        clbDatabase.SetProperty(clbDatabase.Items.Count - 1, pHighlight, cHighlight)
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
                        clbDatabase.SetProperty(clbDatabase.Items.Count - 1, pHighlight, cHighlight)
                        If Globals.ThisAddIn.TaskPaneRefMan.Visible = True Then : Globals.ThisAddIn.RefManReference = sDB(clbDatabase.SelectedIndex) : End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged. ByRef arguments may already have been rewritten by then.
            MyLog("Error...AddRef")
        End Try
    End Sub

    Public Sub SortDBn(ByRef n() As Integer, ByVal nCount As Integer, Optional ByRef bDescending As Boolean = False)

        Try
            bInternalSelectionChange = True
            ' Tags the selected item so the Finally block can find it after the move and select it
            ' again.
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, pMarkSelection, 1)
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
                    If clbDatabase.GetProperty(i, pMarkSelection) = 1 Then
                        clbDatabase.SelectedIndex = i
                        clbDatabase.SetProperty(i, pMarkSelection, 0)
                    End If
                Next
            Catch ex As Exception
                MyLog("Error...SortDBn_2")
            End Try
            bInternalSelectionChange = False
        End Try

    End Sub

    Public Sub SortDBs(ByRef s() As String, ByVal nCount As Integer, Optional ByVal bDescending As Boolean = False)

        Try
            bInternalSelectionChange = True
            clbDatabase.SetProperty(clbDatabase.SelectedIndex, pMarkSelection, 1)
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
                    If clbDatabase.GetProperty(i, pMarkSelection) = 1 Then
                        clbDatabase.SelectedIndex = i
                        clbDatabase.SetProperty(i, pMarkSelection, 0)
                    End If
                Next
            Catch ex As Exception
                MyLog("Error...SortDBs_2")
            End Try
            bInternalSelectionChange = False
        End Try

    End Sub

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
            SortDBn(n, nCount, True)
        Catch ex As Exception
            MyLog("Error...tsbSortYear_Click")
        End Try
    End Sub
End Class
