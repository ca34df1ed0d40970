Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions
Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Rewrites sFieldRef in place from the pieces of a "/" split. Both branches read items from
    ''' index 1 on, so the piece before the first slash does not reach the output.
    ''' </summary>
    Public Sub FixsFieldRef(ByRef sFieldRef As String, Optional ByVal sType As String = "")
        Try
            Dim s() As String
            s = Regex.Split(sFieldRef, "/")
            ' ArrInt has n+1 slots but only 0..n-1 are filled, so ArrInt(n) stays 0. FixRefResult
            ' sorts all n+1 values, which moves the 0 to index 0 so its 1-based reads hit the real
            ' numbers. Example: "/7/3/4" gives {7,3,4,0}, sorted {0,3,4,7}, output "3,4,7".
            If sType = "N" Then 'for numbered reference then sort
                Dim n As Integer
                n = s.Count - 1
                Dim ArrInt(n) As Integer
                For i As Integer = 0 To n - 1
                    ' A non-numeric item throws here, before sFieldRef is assigned, so the caller
                    ' keeps its original text and only a log line is written.
                    ArrInt(i) = s(i + 1)
                Next
                If n = 1 Then
                    sFieldRef = Format(ArrInt(0))
                Else
                    sFieldRef = FixRefResult(n, ArrInt)
                End If
            Else 'for text type citation
                ' Sorting puts the empty leading piece at s(0), and the output starts at s(1).
                ' Example: "/Lee 2001/Adams 1999/Kim 2003" becomes "Adams 1999,Kim 2003 and Lee
                ' 2001", joined by a bare comma.
                Array.Sort(s)
                sFieldRef = ""
                sFieldRef = s(1)
                For i As Integer = 2 To s.Count - 2
                    sFieldRef = sFieldRef + "," + s(i)
                Next
                If s.Count > 2 Then 'use "and" before the last ref
                    sFieldRef = sFieldRef + " and " + s(s.Count - 1)
                End If
            End If
        Catch ex As Exception
            MyLog("Error...FixsFieldRef")
        End Try
    End Sub
    ''' <summary>
    ''' Uses s(1)..s(n) and takes from each the text between its first "&lt;" and last "&gt;"
    ''' (greedy match). An item without brackets adds an empty string. Example: n=3 with
    ''' "&lt;A&gt;", "&lt;B&gt;", "&lt;C&gt;" gives "A, B and C".
    ''' </summary>
    Public Function FixTextTypeRefResult(ByVal n As Integer, ByRef s() As String) As String
        Try
            FixTextTypeRefResult = ""
            Select Case n
                Case 1
                    FixTextTypeRefResult = Regex.Match(s(1), "<(.*)>").Groups.Item(1).Value
                Case 2
                    FixTextTypeRefResult = Regex.Match(s(1), "<(.*)>").Groups.Item(1).Value + " and " + Regex.Match(s(2), "<(.*)>").Groups.Item(1).Value
                Case Else
                    FixTextTypeRefResult = Regex.Match(s(1), "<(.*)>").Groups.Item(1).Value
                    For i As Integer = 2 To n - 1
                        FixTextTypeRefResult = FixTextTypeRefResult + ", " + Regex.Match(s(i), "<(.*)>").Groups.Item(1).Value
                    Next
                    FixTextTypeRefResult = FixTextTypeRefResult + " and " + Regex.Match(s(n), "<(.*)>").Groups.Item(1).Value
            End Select
            Exit Function
        Catch ex As Exception
            MyLog("Error...FixTextTypeRefResult")
            FixTextTypeRefResult = ""
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Merges the MedCite entries of sCode2 into sCode1 just before its closing &lt;/FSCite&gt;. A
    ''' piece already present verbatim is skipped, so merging the same code twice adds nothing.
    ''' </summary>
    Public Sub CombineFieldCodes(ByRef sCode1 As String, ByRef sCode2 As String)
        Try
            Dim s As String
            Dim arrS() As String
            arrS = Regex.Split(sCode2, "<MedCite")
            For Each s In arrS
                If s <> "" Then
                    s = "<MedCite" + Regex.Replace(s, "</FSCite>", "")
                    ' InStr returns a position, and any non-zero value counts as True.
                    If InStr(sCode1, s) Then Continue For
                    ' Regex.Replace inserts before every </FSCite> in sCode1, so the code expects
                    ' exactly one closing tag there.
                    sCode1 = Regex.Replace(sCode1, "</FSCite>", s + "</FSCite>")
                End If
            Next
        Catch ex As Exception
            MyLog("Error...CombineFieldCodes")
        End Try
    End Sub
    ''' <summary>
    ''' Sorts all nRefN+1 entries, slot 0 included, then reads indexes 1..nRefN. The caller's slot 0
    ''' must therefore hold a value no larger than the real numbers, as FixsFieldRef's 0 does.
    ''' </summary>
    Public Function FixRefResult(ByVal nRefN As Integer, ByRef nRefNums() As Integer) As String
        Try
            FixRefResult = ""
            Dim nSorted(nRefN) As Integer
            Array.Copy(nRefNums, nSorted, nRefN + 1)
            Array.Sort(nSorted)
            Dim nRefs(nRefN) As String
            Select Case nRefN
                Case 1
                    FixRefResult = Format(nSorted(1))
                Case 2
                    ' Two numbers are always listed with a comma, even when consecutive.
                    FixRefResult = Format(nSorted(1) & "," & nSorted(2))
                Case Else
                    nRefs(1) = Format(nSorted(1))
                    For i As Integer = 2 To nRefN - 1
                        ' Only a number with neighbours one below and one above is marked "-", so
                        ' only runs of three or more collapse. Example: sorted 3,4,5,7,9 gives
                        ' "3","-","5","7","9".
                        If nSorted(i) = nSorted(i - 1) + 1 And nSorted(i) = nSorted(i + 1) - 1 Then
                            nRefs(i) = "-"
                        Else
                            nRefs(i) = Format(nSorted(i))
                        End If
                    Next
                    nRefs(nRefN) = Format(nSorted(nRefN))
                    FixRefResult = nRefs(1)
                    ' Joining that example gives "3", then "3-" for the dash, then "5" with no
                    ' comma after a dash, then ",7" and ",9", for "3-5,7,9". Sorted 1,2,5 stays
                    ' "1,2,5".
                    For i As Integer = 2 To nRefN
                        If nRefs(i) = "-" Then
                            If nRefs(i - 1) <> "-" Then FixRefResult = FixRefResult + "-"
                        Else
                            If nRefs(i - 1) = "-" Then
                                FixRefResult = FixRefResult + nRefs(i)
                            Else
                                FixRefResult = FixRefResult + "," + nRefs(i)
                            End If
                        End If
                    Next
            End Select
        Catch ex As Exception
            MyLog("Error...FixRefResult")
            FixRefResult = ""
        End Try
    End Function
    Public Function InTextFormattedRef(ByVal n As Integer, ByVal sOUTPUT As String) As String
        Try
            Dim sDBref As String
            sDBref = sDB(n)
            Dim sAu As String = ""
            Dim AuArray() As String
            Dim sAuList As String = ""
            Dim sYR As String = ""
            ' The greedy (.*) spans from the first opening tag to the last closing one, so each
            ' tag should appear once in a record.
            sYR = Regex.Match(sDBref, "<YR>(.*)</YR>").Groups.Item(1).Value
            sAuList = Regex.Match(sDBref, "<AUS>(.*)</AUS>").Groups.Item(1).Value
            sAuList = Regex.Replace(sAuList, "<AU>", "")
            ' Initials collapse so each author reads "Surname Initials": "<AU>Smith J.</AU><AU>Doe
            ' A. B.</AU>" becomes "Smith J</AU>Doe AB</AU>".
            sAuList = Regex.Replace(sAuList, "([A-Z])\. *", "$1")
            sAuList = Regex.Replace(sAuList, ",", "")
            ' A list ending in </AU> leaves a trailing empty piece, so two authors give Count 3.
            AuArray = Regex.Split(sAuList, "</AU>")
            ' The surname is the text before the first space, and a name with no space yields "".
            sAu = Regex.Match(AuArray(0), "(.*?) ").Groups.Item(1).Value
            ' An AU1 placeholder wins over AU2 and always shows only the first surname.
            If Regex.IsMatch(sOUTPUT, "AU1") Then
                sOUTPUT = Regex.Replace(sOUTPUT, "AU1", sAu)
            ElseIf Regex.IsMatch(sOUTPUT, "AU2") Then
                ' Count > 3 means three or more authors ("Smith et. al."). Count 3 means two
                ' ("Smith and Doe"). Anything less shows the first surname alone.
                If AuArray.Count > 3 Then
                    sOUTPUT = Regex.Replace(sOUTPUT, "AU2", sAu + " et. al.")
                ElseIf AuArray.Count > 2 Then
                    sOUTPUT = Regex.Replace(sOUTPUT, "AU2", sAu + " and " + Regex.Match(AuArray(1), "(.*?) ").Groups.Item(1).Value)
                Else
                    sOUTPUT = Regex.Replace(sOUTPUT, "AU2", sAu)
                End If
            End If
            If Regex.IsMatch(sOUTPUT, "YR") Then sOUTPUT = Regex.Replace(sOUTPUT, "YR", sYR)
            InTextFormattedRef = sOUTPUT
        Catch ex As Exception
            MyLog("Error...InTextFormattedRef")
            InTextFormattedRef = ""
        End Try
    End Function
    Public Function FormattedRef(ByVal n As Integer) As String
        Try
            If n < 0 Then
                FormattedRef = ""
                Exit Function
            End If
            Dim s As String
            s = sDB(n)
            'get all fields
            Dim sAU1 As String = ""
            Dim sYr As String = ""
            Dim sTerm As String = ""
            Dim ShortRef() As String
            Dim SubBody As String = ""
            Dim sVO As String = ""
            Dim sPG As String = ""
            Dim sJN As String = ""
            Dim sAU As String = ""
            Dim sTextType As String = ""
            sAU1 = Regex.Match(s, "<AU1>(.*)</AU1>").Groups.Item(1).Value
            sYr = Regex.Match(s, "<YR>(.*)</YR>").Groups.Item(1).Value
            ' A letter suffix on the year is dropped, e.g. "2001a" becomes "2001".
            If Regex.IsMatch(sYr, "[a-z]\z") Then
                sYr = Regex.Match(sYr, "(.*)[a-z]").Groups.Item(1).Value
            End If
            sTerm = Regex.Match(s, "<TI>(.*)</TI>").Groups.Item(1).Value
            sVO = Regex.Match(s, "<VO>(.*)</VO>").Groups.Item(1).Value
            sPG = Regex.Match(s, "<PG>(.*)</PG>").Groups.Item(1).Value
            sJN = Regex.Match(s, "<JN>(.*)</JN>").Groups.Item(1).Value
            sAU = Regex.Match(s, "<AUS>(.*)</AUS>").Groups.Item(1).Value
            ' Matches only when the record text itself begins with "PST - ". The value runs to the
            ' end of that line.
            sTextType = Regex.Match(s, "^PST - (.*)").Groups.Item(1).Value
            SubBody = "[" + sYr + " " + sAU1 + "] " + sTerm
            sAU = Regex.Replace(sAU, "<AU1>", "")
            If sTextType = "aheadofprint" Then sPG = "(online-in press)"
            Dim sOrder As String
            Dim sDelim As String
            Dim n1 As Integer
            Dim n2 As Integer
            ' Example template: "AU3>6. TI. iJN YR;VO:PGa." The options AU3>6, AU<;> and PGa are
            ' read and reduced to their bare field names before the slots are built.
            sOrder = tbCitationFormat.Lines(0) 'default order,delimit and USE
            n1 = 0
            n2 = 0
            ' "AU3>6" sets n1=3 and n2=6 and is reduced to "AU".
            If Regex.IsMatch(sOrder, "AU(\d+)>(\d+)") Then
                n1 = Val(Regex.Match(sOrder, "AU(\d+)>(\d+)").Groups.Item(1).Value)
                n2 = Val(Regex.Match(sOrder, "AU(\d+)>(\d+)").Groups.Item(2).Value)
                sOrder = Regex.Replace(sOrder, "(AU)(\d+)>(\d+)", "$1")
            End If
            sDelim = ", "
            ' "AU<;>" sets the author delimiter to "; " instead of the default ", ".
            If Regex.IsMatch(sOrder, "AU<.>") Then
                sDelim = Regex.Match(sOrder, "AU<(.)>").Groups.Item(1).Value + " "
                sOrder = Regex.Replace(sOrder, "(AU)<.>", "$1")
            End If
            Dim sPgFormat As String = "1"
            ' "PGa" selects abbreviated page ranges and "PGf" the first page only. Any other
            ' letter, or none, keeps the full range.
            If Regex.IsMatch(sOrder, "PG[a-z]") Then
                sPgFormat = Regex.Match(sOrder, "PG([a-z])").Groups.Item(1).Value
                sOrder = Regex.Replace(sOrder, "(PG)[a-z]", "$1")
            End If
            ' The example becomes "{AU}. {TI}. i{JN} {YR};{VO}:{PG}.".
            sOrder = Regex.Replace(sOrder, "([A-Z]+)", "{$1}")
            ' In a replacement string the backslash is literal and ${F} inserts the letter, so
            ' "i{JN}" becomes "\i {JN}\i0", the RTF on/off pair around the field.
            sOrder = Regex.Replace(sOrder, "(?<F>[a-z])({.*?})", "\${F} $1\${F}0")
            If sAU = "" Then
                ' With no authors, the {AU} field is dropped together with the punctuation up to
                ' the next field. A pattern with no {AU} is kept.
                If Regex.IsMatch(sOrder, "{AU}") Then sOrder = Regex.Match(sOrder, "(.*){AU}").Groups.Item(1).Value + Regex.Match(sOrder, "{AU}\W*({.*)").Groups.Item(1).Value
            Else
                ' Applies the same initial and comma cleanup as InTextFormattedRef, then splits on
                ' </AU>.
                sAU = Regex.Replace(sAU, "([A-Z])\. *", "$1")
                sAU = Regex.Replace(sAU, ",", "")
                sAU = Regex.Replace(sAU, "<AU>", "")
                ShortRef = Regex.Split(sAU, "</AU>")
                Dim sEtAl As String
                Dim Count As Integer
                sEtAl = ""
                ' ShortRef.Count includes the empty piece after the last </AU>. With AU3>6, six
                ' authors give 7 pieces and print three plus "et. al.", while five authors give 6
                ' pieces and print all.
                If n1 > 0 And ShortRef.Count > n2 Then
                    Count = n1
                    sEtAl = "et. al."
                Else
                    Count = ShortRef.Count
                End If
                sAU = ""
                For i As Integer = 0 To Count - 1
                    sAU = sAU + ShortRef(i) + sDelim
                Next
                sAU = sAU + sEtAl
                ' Strips the trailing delimiters, including the one added for the empty last piece
                ' ("Smith J, Doe A, , " becomes "Smith J, Doe A"). It also strips the final "." of
                ' "et. al.".
                sAU = Regex.Replace(sAU, "[^\w]*\z", "")
                sOrder = Regex.Replace(sOrder, "{AU}", sAU)
            End If
            sOrder = Regex.Replace(sOrder, "{YR}", sYr)
            sOrder = Regex.Replace(sOrder, "{JN}", sJN)
            sOrder = Regex.Replace(sOrder, "{VO}", sVO)
            ' Example "159-61": the end page is shorter and smaller, so it is widened to "161"
            ' from the start page's leading digits. It then prints "159-61" for a, "159" for f and
            ' "159-161" otherwise.
            If InStr(sPG, "-") Then
                Dim nPg1 As Integer
                Dim nPg2 As Integer
                Dim sPG1 As String = Regex.Match(sPG, "(.*)-").Groups.Item(1).Value
                Dim sPG2 As String = Regex.Match(sPG, "-(.*)").Groups.Item(1).Value
                nPg1 = Val(sPG1)
                nPg2 = Val(sPG2)
                If nPg2 < nPg1 And Len(sPG2) < Len(sPG1) Then sPG2 = Mid(sPG1, 1, Len(sPG1) - Len(sPG2)) + sPG2
                Select Case sPgFormat
                    Case "a" 'abbreviated 159-61
                        Dim i As Integer
                        ' Finds the first digit where the end page differs from the start page and
                        ' keeps the end page from there. For "161" against "159", it differs at
                        ' position 2 and keeps "61".
                        For i = 1 To sPG1.Length
                            If Mid(sPG2, i, 1) <> Mid(sPG1, i, 1) Then
                                sPG2 = Mid(sPG2, i, Len(sPG2) - i + 1)
                                Exit For
                            End If
                        Next i
                        sPG = sPG1 + "-" + sPG2
                    Case "f" 'first page 159
                        sPG = sPG1
                    Case Else 'full 159-161
                        sPG = sPG1 + "-" + sPG2
                End Select
            End If
            sOrder = Regex.Replace(sOrder, "{PG}", sPG)
            sOrder = Regex.Replace(sOrder, "{TI}", sTerm)
            ' Where an empty field leaves two punctuation marks in a row, only the second is kept.
            ' "2001;:12" with no volume becomes "2001:12".
            sOrder = Regex.Replace(sOrder, "(\. *|, *|; *|: *)(\.|;|,|:)", "$2")
            FormattedRef = sOrder
            Exit Function
        Catch ex As Exception
            MyLog("Error...FormattedRef")
            FormattedRef = ""
            Exit Function
        End Try
    End Function
    Public Function FormattedTotalRefInText(ByVal s As String) As String
        Try
            Dim sOrder As String
            sOrder = tbCitationFormat.Lines(1)
            ' The greedy match removes everything from the first "{" to the last "}".
            sOrder = Regex.Replace(sOrder, "{.*}", "")
            s = Regex.Replace(sOrder, "<.*>", s)
            If Mid(sOrder, 1, 1) = "^" Then
                FormattedTotalRefInText = "\super " + Mid(s, 2, Len(s) - 1) + "\nosupersub"
            Else
                FormattedTotalRefInText = s
            End If
            Exit Function
        Catch ex As Exception
            MyLog("Error...FormattedTotalRefInText")
            FormattedTotalRefInText = ""
            Exit Function
        End Try
    End Function
    Private Sub tsbCheckCompatibility_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bTR As Boolean = False
        NormalizeENDataFields(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        With Globals.ThisAddIn.Application
            With .ActiveDocument
                ' Track changes are saved and turned off so the code rewrites are not recorded.
                ' Finally restores the user's setting even when the loop throws.
                bTR = .TrackRevisions
                .TrackRevisions = False
                Try
                    Dim f As Word.Field
                    Dim s As String
                    For Each f In .Fields
                        If IsNothing(f.Code.Text) Then Continue For
                        s = f.Code.Text
                        ' Fields matching CITE.DATA are only highlighted yellow and never
                        ' rewritten. The "." in the pattern matches any character.
                        If Regex.IsMatch(s, "ADDIN .*CITE.DATA") Then
                            f.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                            Continue For
                        End If
                        If bEN Then
                            ' When bEN is set, every field is renamed from FS to EN form and
                            ' passed through FS2EN.
                            s = Regex.Replace(s, "FS.CITE", "EN.CITE")
                            FS2EN(s)
                            f.Code.Text = s
                        Else
                            ' EN2FS returns False for an unknown library and also when it throws.
                            ' Such citation fields keep their code and are highlighted; a field
                            ' with nothing to convert, such as one already in FS form, is left.
                            If EN2FS(s) Then
                                ' The rebuilt records are wrapped in a new FS field code. This
                                ' happens only when the text changed.
                                If s <> f.Code.Text Then f.Code.Text = " ADDIN FS.CITE <FSCite>" + s + "</FSCite>"
                            ElseIf Regex.IsMatch(s, "ADDIN") Then
                                f.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                            End If
                        End If
                    Next
                Catch ex As Exception
                    MyLog("Error...tsbCheckCompatibility_Click")
                Finally
                    .TrackRevisions = bTR
                End Try
            End With
        End With
    End Sub
    ''' <summary>
    ''' Chooses a parser from the library name in the field code and splits the code into one piece
    ''' per &lt;Cite. It registers each citation through AddRef and rebuilds sText from the returned
    ''' sDB records.
    ''' </summary>
    Public Function EN2FS(ByRef sText As String) As Boolean
        Try
            Dim sAu As String = ""
            Dim sYr As String = ""
            Dim sLib As String = ""
            Dim ShortRef() As String
            Dim sAbbr As String = ""
            Dim sVO As String = ""
            Dim sPG As String = ""
            Dim sJN As String = ""
            Dim sAuthors As String = ""
            ' Captures the name before ".CITE": FS and EN share one parser, REFMGR has its own,
            ' and any other name returns False.
            sLib = Regex.Match(sText, "ADDIN (.*)\.CITE").Groups.Item(1).Value
            If sLib = "FS" Or sLib = "EN" Then
                If Regex.IsMatch(sText, "<Cite") Then
                    ' Text before the first <Cite is dropped, and the empty first piece of the
                    ' split is skipped below.
                    sText = Regex.Match(sText, "(<Cite.*)").Groups.Item(1).Value
                    Dim arrS() As String 'array for array
                    arrS = Regex.Split(sText, "<Cite")
                    sText = "" 'empty and provide new value
                    For Each s As String In arrS
                        If s = "" Then Continue For
                        sAu = Regex.Match(s, "<Author>(.*)</Author>").Groups.Item(1).Value
                        HTML2Txt(sAu)
                        sYr = Regex.Match(s, "<Year>(.*)</Year>").Groups.Item(1).Value
                        sAbbr = Regex.Match(s, "<title>(.*)</title>", RegexOptions.IgnoreCase).Groups.Item(1).Value
                        HTML2Txt(sAbbr) 'to preserve format
                        sVO = Regex.Match(s, "<volume>(.*)</volume>", RegexOptions.IgnoreCase).Groups.Item(1).Value
                        sPG = Regex.Match(s, "<pages>(.*)</pages>", RegexOptions.IgnoreCase).Groups.Item(1).Value
                        ' sLib is reused for the accession number. This is safe because the branch
                        ' was chosen already.
                        sLib = Regex.Match(s, "<accession-num>(.*)</accession-num>", RegexOptions.IgnoreCase).Groups.Item(1).Value
                        sJN = Regex.Match(s, "<full-title>(.*?)</full-title>", RegexOptions.IgnoreCase).Groups.Item(1).Value
                        If sJN = "" Then sJN = Regex.Match(s, "<SECONDARY_TITLE>(.*?)</SECONDARY_TITLE>", RegexOptions.IgnoreCase).Groups.Item(1).Value 'EN v10
                        HTML2Txt(sJN)
                        sAuthors = Regex.Match(s, "<authors>(.*)</authors>", RegexOptions.IgnoreCase).Groups.Item(1).Value
                        sAuthors = Regex.Replace(sAuthors, "</author>", "", RegexOptions.IgnoreCase)
                        ' The piece before the first <author> is counted, so ShortRef.Count - 1 is
                        ' passed as the author count.
                        ShortRef = Regex.Split(sAuthors, "<author>", RegexOptions.IgnoreCase)
                        ' nPos starts at -1, and a record is appended only when nPos is 0 or more
                        ' after AddRef.
                        Dim nPos As Integer = -1
                        AddRef(sAu, sYr, ShortRef, ShortRef.Count - 1, sAbbr, sJN, sVO, sPG, sLib, "", "", nPos, "", "", 0)
                        If nPos >= 0 Then sText = sText & sDB(nPos)
                    Next
                End If
                ' Also returns True when there is no <Cite. sText is then unchanged, so the caller
                ' leaves the field alone.
                EN2FS = True
            ElseIf sLib = "REFMGR" Then
                If Regex.IsMatch(sText, "<Cite") Then
                    sText = Regex.Match(sText, "(<Cite.*)").Groups.Item(1).Value
                    Dim arrS() As String 'array for array
                    arrS = Regex.Split(sText, "<Cite")
                    sText = "" 'empty and provide new value
                    For Each s As String In arrS
                        If s = "" Then Continue For
                        sAu = Regex.Match(s, "<Author>(.*)</Author>").Groups.Item(1).Value
                        sYr = Regex.Match(s, "<Year>(.*)</Year>").Groups.Item(1).Value
                        sAbbr = Regex.Match(s, "<Title_Primary>(.*)</Title_Primary>").Groups.Item(1).Value
                        ' A title containing markup keeps only its first text run between tags.
                        If Regex.IsMatch(sAbbr, "<") Then sAbbr = Regex.Match(sAbbr, ">(.*?)<").Groups.Item(1).Value
                        HTML2Txt(sAbbr) 'to preserve format
                        sVO = Regex.Match(s, "<Volume>(.*)</Volume>").Groups.Item(1).Value
                        Dim sPG1 As String = Regex.Match(s, "<Start_Page>(.*)</Start_Page>").Groups.Item(1).Value
                        Dim sPG2 As String = Regex.Match(s, "<End_Page>(.*)</End_Page>").Groups.Item(1).Value
                        sPG = ""
                        ' A page range is built only when a start page exists.
                        If sPG1 <> "" Then sPG = sPG1 + "-" + sPG2
                        ' The identifier is the text after "PM:" in Web_URL.
                        sLib = Regex.Match(s, "Web_URL>PM:(.*)</Web_URL>").Groups.Item(1).Value
                        sJN = Regex.Match(s, "<Periodical>(.*?)</Periodical>").Groups.Item(1).Value
                        ' Value keeps the tags, so after the closing tags are removed the split on
                        ' the opening tag leaves an empty first piece.
                        sAuthors = Regex.Match(s, "(<Authors_Primary>.*</Authors_Primary>)").Value
                        sAuthors = Regex.Replace(sAuthors, "</Authors_Primary>", "")
                        ShortRef = Regex.Split(sAuthors, "<Authors_Primary>")
                        Dim nPos As Integer = -1
                        AddRef(sAu, sYr, ShortRef, ShortRef.Count - 1, sAbbr, sJN, sVO, sPG, sLib, "", "", nPos, "", "", 0)
                        If nPos >= 0 Then sText = sText & sDB(nPos)
                    Next
                End If
                EN2FS = True
            Else
                EN2FS = False
            End If
        Catch ex As Exception
            MyLog("Error...EN2FS")
        End Try
    End Function
    ''' <summary>
    ''' Rewrites an FS citation code into EN record markup in place. On an exception sText may be
    ''' left partly converted.
    ''' </summary>
    Public Sub FS2EN(ByRef sText As String)
        Try
            sText = Regex.Replace(sText, "<MedCite>", "<Cite ExcludeYear=""1"">")
            ' Every tag goes through FS2ENEvaluator. The following replacements match lower-case
            ' tags such as </authors> and </volume>, and the skeleton they insert is added after
            ' this pass.
            sText = Regex.Replace(sText, "(</?)(.*?)(>)", AddressOf FS2ENEvaluator)
            ' After each </Year> this opens a fixed record skeleton with record number 1 and an
            ' open <contributors>.
            sText = Regex.Replace(sText, "</Year>", "</Year><RecNum>1</RecNum><record><rec-number>1</rec-number><ref-type name=""Journal Article"">17</ref-type><contributors>")
            ' These steps close the section the previous step opened and open the next one, so
            ' their order must follow the tag order: authors, title, full-title.
            sText = Regex.Replace(sText, "</authors>", "</authors></contributors><titles>")
            sText = Regex.Replace(sText, "</title>", "</title></titles><periodical>")
            sText = Regex.Replace(sText, "</full-title>", "</full-title></periodical>")
            ' Each citation's dates take the year from its own <Year>, which comes before its volume.
            sText = Regex.Replace(sText, "(<Year>(.*?)</Year>.*?)</volume>", "$1</volume><dates><year>$2</year></dates><urls></urls></record>")
        Catch ex As Exception
            MyLog("Error...FS2EN")
        End Try
    End Sub
End Class
