Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Word = Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions


Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' The value passed for _bTrackRev is replaced at once by the document's own setting, which is
    ''' what gets restored at the end.
    ''' </summary>
    Private Sub UpdateDocAndList(ByVal _bTrackRev As Boolean)
        'utility function to update document's field codes and citation format, and the rtb list box
        Dim k As Integer
        Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        Dim app As Word.Application = Globals.ThisAddIn.Application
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

                        Dim sFieldText As String = ""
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
                                sFieldRtf = "{\rtf1\ansi\plain" + sFieldRtf + "}"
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
                                sFieldRtf = "{\rtf1\ansi\plain" + sFieldRtf + "}"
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
                            sFieldRtf = "{\rtf1\ansi\plain" + sFieldRtf + "}"
                            Clipboard.SetData(DataFormats.Rtf, sFieldRtf)
                            doc.Fields(k).Result.Paste()
                        End If
                    Next
                    For k = 1 To nFields
                        sText = sText + "\par " & aFieldRefFormattedText(CInt(aRefOrder(k)))
                    Next

                End If
                If sText <> "" Then
                    sText = "{\rtf1\ansi\plain" + sText & "}" 'make the text for the reflist in the rtf format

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

    Public Sub FixsFieldRef(ByRef sFieldRef As String, Optional ByVal sType As String = "")
        Try


            ' sFieldRef starts with "/", so sRefs(0) is empty and entries begin at index 1.
            ' Example: "/3/1/2" gives {"", "3", "1", "2"}.
            Dim sRefs() As String = Regex.Split(sFieldRef, "/")
            If sType = "N" Then
                Dim nRefN As Integer = sRefs.Count - 1
                ' nRefNums has one more slot than there are numbers, and the last slot stays 0.
                ' FixRefResult sorts a copy, so the 0 moves to index 0 and the real numbers land
                ' at 1..nRefN, the 1-based layout it reads. Cited numbers start at 1, so the 0
                ' always sorts first.
                Dim nRefNums(nRefN) As Integer
                For i As Integer = 0 To nRefN - 1
                    nRefNums(i) = CInt(sRefs(i + 1))
                Next
                If nRefN = 1 Then
                    sFieldRef = Format(nRefNums(0), "")
                Else
                    sFieldRef = FixRefResult(nRefN, nRefNums)
                End If


            Else
                ' The empty element from the leading "/" sorts first, so sRefs(1) onward are the
                ' tags in ascending order. Example: "/Smith 2001/Adams 1999" gives "Adams 1999 and
                ' Smith 2001"; three tags give "A,B and C", with no space after the comma.
                Array.Sort(sRefs)
                sFieldRef = ""
                sFieldRef = sRefs(1)
                For i As Integer = 2 To sRefs.Count - 2
                    sFieldRef = sFieldRef & "," & sRefs(i)
                Next
                If sRefs.Count > 2 Then sFieldRef = sFieldRef & " and " & sRefs(sRefs.Count - 1)
            End If
        Catch
            MyLog("Error...FixsFieldRef")
        End Try
    End Sub


    ''' <summary>
    ''' s is 1-based, and each entry contributes the text between its first "&lt;" and last "&gt;".
    ''' Example: three entries give "a, b and c".
    ''' </summary>
    Public Function FixTextTypeRefResult(ByVal n As Integer, ByRef s() As String) As String
        'utility function to fix the field code for the final reference numbering when needed
        'main complication arise when multiple citations are placed as one field code
        'takes the input as an array of strings (s), ordered so that s(i)=position in text
        Try
            FixTextTypeRefResult = ""
            Select Case n
                Case 1
                    FixTextTypeRefResult = Regex.Match(s(1), ("<(.*)>")).Groups(1).Value
                Case 2
                    FixTextTypeRefResult = Regex.Match(s(1), ("<(.*)>")).Groups(1).Value & " and " & Regex.Match(s(2), ("<(.*)>")).Groups(1).Value
                Case Else
                    FixTextTypeRefResult = Regex.Match(s(1), ("<(.*)>")).Groups(1).Value
                    For j As Integer = 2 To n - 1
                        FixTextTypeRefResult = FixTextTypeRefResult & ", " & Regex.Match(s(j), ("<(.*)>")).Groups(1).Value
                    Next
                    FixTextTypeRefResult = FixTextTypeRefResult & " and " & Regex.Match(s(n), ("<(.*)>")).Groups(1).Value
            End Select

        Catch
            MyLog("Error...FixTextTypeRefResult")
            FixTextTypeRefResult = ""
        End Try
    End Function

    ''' <summary>
    ''' Each citation in sCode2 is inserted before "&lt;/FSCite&gt;" in sCode1 unless identical text
    ''' is already there, so duplicates are dropped only on an exact match. Every "&lt;/FSCite&gt;"
    ''' in sCode1 receives the insertion.
    ''' </summary>
    Public Sub CombineFieldCodes(ByRef sCode1 As String, ByRef sCode2 As String)
        Try
            Dim sCode2Array() As String = Regex.Split(sCode2, "<MedCite")
            For Each s As String In sCode2Array
                If s <> "" Then
                    s = "<MedCite" & Regex.Replace(s, "</FSCite>", "")
                    ' InStr returns a position; any nonzero value counts as True.
                    If InStr(sCode1, s) Then
                        'this citation is already listed
                    Else
                        sCode1 = Regex.Replace(sCode1, "</FSCite>", s & "</FSCite>")
                    End If
                End If
            Next
        Catch
            MyLog("Error...CombineFieldCodes")
        End Try
    End Sub

    ''' <summary>
    ''' Expects nRefNums to hold nRefN+1 values, the smallest being a filler that sorts to index 0.
    ''' Runs of three or more consecutive numbers collapse to "first-last". Example: {3,1,2,0} sorts
    ''' to {0,1,2,3} and gives "1-3"; {4,1,2,0} gives "1,2,4". Two numbers are always joined with a
    ''' comma.
    ''' </summary>
    Public Function FixRefResult(ByVal nRefN As Integer, ByRef nRefNums() As Integer) As String
        Try
            FixRefResult = ""
            Dim nRefNumsOrdered(nRefN) As Integer
            Array.Copy(nRefNums, nRefNumsOrdered, nRefN + 1)
            Array.Sort(nRefNumsOrdered)
            Dim nTotal(nRefN) As String

            Select Case nRefN
                Case 1
                    FixRefResult = Format(nRefNumsOrdered(1), "")
                Case 2
                    FixRefResult = Format(nRefNumsOrdered(1) & "," & nRefNumsOrdered(2), "")
                Case Else
                    nTotal(1) = Format(nRefNumsOrdered(1), "")
                    For i As Integer = 2 To nRefN - 1
                        ' A middle number becomes "-" only when both neighbours are consecutive
                        ' with it; the first and last sorted numbers are always written.
                        If (nRefNumsOrdered(i) = nRefNumsOrdered(i - 1) + 1) And (nRefNumsOrdered(i) = nRefNumsOrdered(i + 1) - 1) Then
                            nTotal(i) = "-"
                        Else
                            nTotal(i) = Format(nRefNumsOrdered(i), "")
                        End If
                    Next
                    nTotal(nRefN) = Format(nRefNumsOrdered(nRefN), "")

                    'Now string together in order, only showing "-" separating the end of a range of numbers
                    FixRefResult = nTotal(1)
                    For i As Integer = 2 To nRefN

                        If nTotal(i) = "-" Then
                            If nTotal(i - 1) <> "-" Then FixRefResult = FixRefResult & "-"
                        Else
                            If nTotal(i - 1) = "-" Then
                                FixRefResult = FixRefResult + nTotal(i)
                            Else
                                FixRefResult = FixRefResult & "," & nTotal(i)
                            End If
                        End If
                    Next
            End Select

        Catch
            MyLog("Error...FixRefResult")
            FixRefResult = ""
        End Try
    End Function

    ''' <summary>
    ''' n is the index the caller uses for clbDatabase, so sDB must keep the same order as the list
    ''' items.
    ''' </summary>
    Public Function InTextFormattedRef(ByVal n As Integer, ByVal sOUTPUT As String) As String
        Try
            Dim sText As String = CStr(sDB.Item(n))

            Dim sRef As String = ""
            Dim sYear As String = ""
            Dim sFA As String = "" ' first author
            Dim sAuthors As String = ""
            Dim sBaseAU As String = "" ' all authors
            Dim sJournalKeeptag As String = ""
            Dim sJournal As String = ""
            Dim sIF As String = ""
            Dim sTitle As String = ""
            Dim bInc As Boolean = False

            'in text citation output
            sYear = Regex.Match(sText, ("<YR>(.*)</YR>")).Groups(1).Value
            sBaseAU = Regex.Match(sText, "<AUS>(.*)</AUS>").Groups(1).Value

            sBaseAU = Regex.Replace(sBaseAU, "<AU>", "")
            ' Turns initials like "J. " into "J", so the surname is the text before the first
            ' space.
            sBaseAU = Regex.Replace(sBaseAU, "([A-Z])\. *", "$1")
            sBaseAU = Regex.Replace(sBaseAU, ",", "")

            ' After "<AU>" is removed each author ends with "</AU>", so the split leaves an empty
            ' last element. Example: "<AU>Smith J.</AU><AU>Adams B.</AU>" gives {"Smith J", "Adams
            ' B", ""}.
            Dim sAUIS() As String = Regex.Split(sBaseAU, ("</AU>"))

            Dim sFirstAU As String = Regex.Match(sAUIS(0), ("(.*?) ")).Groups(1).Value
            ' Only one of AU1 or AU2 is substituted; with AU1 present, an AU2 in the same pattern
            ' is left as typed.
            If Regex.IsMatch(sOUTPUT, ("AU1")) Then
                sOUTPUT = Regex.Replace(sOUTPUT, ("AU1"), sFirstAU)
            ElseIf Regex.IsMatch(sOUTPUT, ("AU2")) Then
                ' A count above 3 means three or more authors and gives "Smith et. al."; two
                ' authors give "Smith and Adams"; one gives the surname alone.
                If sAUIS.Count > 3 Then
                    sOUTPUT = Regex.Replace(sOUTPUT, ("AU2"), sFirstAU & " et. al.")
                ElseIf sAUIS.Count > 2 Then
                    sOUTPUT = Regex.Replace(sOUTPUT, ("AU2"), sFirstAU & " and " & Regex.Match(sAUIS(1), ("(.*?) ")).Groups(1).Value)
                Else
                    sOUTPUT = Regex.Replace(sOUTPUT, ("AU2"), sFirstAU)
                End If
            End If
            ' Example: "AU2 YR" with two authors and year 2001 gives "Smith and Adams 2001".
            If Regex.IsMatch(sOUTPUT, ("YR")) Then sOUTPUT = Regex.Replace(sOUTPUT, ("YR"), sYear)
            InTextFormattedRef = sOUTPUT

        Catch
            MyLog("Error...InTextFormattedRef")
            InTextFormattedRef = ""
        End Try
    End Function

End Class
