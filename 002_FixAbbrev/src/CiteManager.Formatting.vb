' Formats stored reference records as citation text from a two-line template in tbCitationFormat,
' and converts citation fields in the active Word document between two tagged forms. FormattedRef
' fills the first template line's field codes from a record in sDB, and FormattedTotalRefInText
' wraps in-text citation text using the second line. The toolbar handler walks the document's
' Fields with revision tracking switched off. It highlights data fields and unrecognised ADDIN
' fields, and rewrites cite fields through FS2EN or EN2FS depending on bEN. EN2FS parses each Cite
' entry, registers it through AddRef and rebuilds the field text from the sDB records this yields.
Imports System.Text.RegularExpressions

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds the reference for record n of sDB from the first template line; a negative n gives an
    ''' empty string, and so does any exception after it is logged.
    ''' </summary>
    Public Function FormattedRef(ByVal n As Integer) As String

        Try

            If n < 0 Then
                FormattedRef = ""
                Exit Function
            End If

            Dim sRefBase As String = sDB(n)
            Dim sRef As String
            Dim sAuthor As String = ""
            Dim sYear As String = ""
            Dim sTitle As String = ""
            Dim sVolume As String = ""
            Dim sPages As String = ""
            Dim sJournal As String = ""
            Dim sAuthor1 As String = ""
            Dim sStatus As String = ""

            ' Each field is the greedy text between its tags on one line; a missing tag gives an
            ' empty string.
            sAuthor = Regex.Match(sRefBase, "<AU1>(.*)</AU1>").Groups(1).Value
            sYear = Regex.Match(sRefBase, "<YR>(.*)</YR>").Groups(1).Value
            ' A trailing lowercase letter is dropped from the year, so "2005a" becomes "2005".
            If Regex.IsMatch(sYear, "[a-z]\z") Then
                sYear = Regex.Match(sYear, "(.*)[a-z]").Groups(1).Value
            End If
            sTitle = Regex.Match(sRefBase, "<TI>(.*)</TI>").Groups(1).Value
            sVolume = Regex.Match(sRefBase, "<VO>(.*)</VO>").Groups(1).Value
            sPages = Regex.Match(sRefBase, "<PG>(.*)</PG>").Groups(1).Value
            sJournal = Regex.Match(sRefBase, "<JN>(.*)</JN>").Groups(1).Value
            sAuthor1 = Regex.Match(sRefBase, "<AUS>(.*)</AUS>").Groups(1).Value
            ' Without Multiline, ^ anchors only at the record's start, so the status is read only
            ' when the record begins with a PST line.
            sStatus = Regex.Match(sRefBase, "^PST - (.*)").Groups(1).Value


            sAuthor1 = Regex.Replace(sAuthor1, "<AU1>", "")
            If sStatus = "aheadofprint" Then
                sPages = "(online-in press)"
            End If
            sRef = tbCitationFormat.Lines(0)

            Dim iNumAuthorsToUse, iAuthorToStartWith As Integer
            iNumAuthorsToUse = 0
            iAuthorToStartWith = 0

            ' AUn>m sets how many authors to print (n) and the piece count that must be exceeded
            ' before truncation (m); the suffix is then cut back to AU.
            If Regex.IsMatch(sRef, "AU(\d+)>(\d+)") Then
                iNumAuthorsToUse = Val(Regex.Match(sRef, "AU(\d+)>(\d+)").Groups(1).Value)
                iAuthorToStartWith = Val(Regex.Match(sRef, "AU(\d+)>(\d+)").Groups(2).Value)
                sRef = Regex.Replace(sRef, "(AU)(\d+)>(\d+)", "$1")
            End If
            Dim sAuthorSep As String = ", "
            ' AU<;> picks the author separator, giving "; " here; the default is ", ".
            If Regex.IsMatch(sRef, "AU<.>") Then
                sAuthorSep = Regex.Match(sRef, "AU<(.)>").Groups(1).Value & " "
                sRef = Regex.Replace(sRef, "(AU)<.>", "$1")
            End If


            Dim author As String
            author = "1"


            ' Here author holds the page style from PGa or PGf, default "1": a abbreviates the end
            ' page, f keeps only the first page.
            If Regex.IsMatch(sRef, "PG[a-z]") Then
                author = Regex.Match(sRef, "PG([a-z])").Groups(1).Value
                sRef = Regex.Replace(sRef, "(PG)[a-z]", "$1")
            End If

            'convert all capitalized words to bracketed ones
            sRef = Regex.Replace(sRef, "([A-Z]+)", "{$1}")

            ' A lowercase letter right before a field becomes an RTF control word around it, so
            ' "i{JN}" turns into "\i {JN}\i0".
            sRef = Regex.Replace(sRef, "(?<F>[a-z])({.*?})", "\${F} $1\${F}0")

            If sAuthor1 = "" Then
                ' With no author list, {AU} is removed. Text after it survives only when nothing
                ' but non-word characters lead to the next field. A pattern with no {AU} is kept.
                If Regex.IsMatch(sRef, "{AU}") Then sRef = Regex.Match(sRef, "(.*){AU}").Groups(1).Value & Regex.Match(sRef, "{AU}\W*({.*)").Groups(1).Value
            Else


                ' Initials lose their periods and following spaces, and commas go, so "Smith, J.
                ' A." becomes "Smith JA".
                sAuthor1 = Regex.Replace(sAuthor1, "([A-Z])\. *", "$1")
                sAuthor1 = Regex.Replace(sAuthor1, ",", "")
                sAuthor1 = Regex.Replace(sAuthor1, "<AU>", "")
                ' "Smith JA</AU>Doe B</AU>" splits into "Smith JA", "Doe B" and an empty last
                ' piece.
                Dim auarr() As String = Regex.Split(sAuthor1, "</AU>")

                Dim strETAL As String = ""
                Dim MinNum As Integer
                ' The threshold is compared with the piece count, empty trailing piece included;
                ' without truncation every piece is joined.
                If iNumAuthorsToUse > 0 And auarr.Count > iAuthorToStartWith Then
                    MinNum = iNumAuthorsToUse
                    strETAL = "et. al."
                Else
                    MinNum = auarr.Count
                End If

                sAuthor1 = ""
                For i As Integer = 0 To MinNum - 1
                    sAuthor1 = sAuthor1 & auarr(i) & sAuthorSep

                Next
                sAuthor1 = sAuthor1 & strETAL

                ' Trailing separators and punctuation are stripped, so "Smith JA, Doe B, , "
                ' becomes "Smith JA, Doe B" and "Smith JA, et. al." ends as "Smith JA, et. al".
                sAuthor1 = Regex.Replace(sAuthor1, "[^\w]*\z", "")
                sRef = Regex.Replace(sRef, "{AU}", sAuthor1)


            End If


            sRef = Regex.Replace(sRef, "{YR}", sYear)

            sRef = Regex.Replace(sRef, "{JN}", sJournal)

            sRef = Regex.Replace(sRef, "{VO}", sVolume)

            ' InStr returns the dash position, and any nonzero position counts as True.
            If InStr(sPages, "-") Then
                Dim sPage1, sPage2 As String
                sPage1 = Regex.Match(sPages, "(.*)-").Groups(1).Value
                sPage2 = Regex.Match(sPages, "-(.*)").Groups(1).Value

                Dim page1, page2, length As Integer
                page1 = Val(sPage1)
                page2 = Val(sPage2)

                ' An abbreviated end page is expanded from the first page's leading digits:
                ' "1234-56" gives sPage2 "12" & "56" = "1256".
                If page2 < page1 And Len(sPage2) < Len(sPage1) Then
                    sPage2 = Mid(sPage1, 1, Len(sPage1) - Len(sPage2)) & sPage2

                End If

                ' Style a keeps the end page from its first differing character: "1234-1256"
                ' differs at the third, giving "1234-56"; identical pages stay whole.
                Select Case author
                    Case "a"
                        length = sPage1.Length
                        For i As Integer = 1 To length
                            If Mid(sPage2, i, 1) <> Mid(sPage1, i, 1) Then

                                sPage2 = Mid(sPage2, i, Len(sPage2) - i + 1)

                                Exit For
                            End If
                        Next

                        sPages = sPage1 & "-" & sPage2
                    Case "f"
                        sPages = sPage1
                    Case Else
                        sPages = sPage1 & "-" & sPage2

                End Select
            End If


            sRef = Regex.Replace(sRef, "{PG}", sPages)


            sRef = Regex.Replace(sRef, "{TI}", sTitle)


            ' A punctuation mark and spaces followed by another collapse to the second, so "Smith
            ' JA, . 2005" becomes "Smith JA. 2005", covering gaps left by empty fields.
            sRef = Regex.Replace(sRef, "(\. *|, *|; *|: *)(\.|;|,|:)", "$2")

            Return sRef

        Catch ex As Exception
            MyLog("Error...FormattedRef")
            FormattedRef = ""
        End Try
    End Function

    ''' <summary>
    ''' Drops any span from the first { to the last } in the second template line, then replaces the
    ''' span from the first &lt; to the last &gt; with s, so "(&lt;n&gt;)" with "3" gives "(3)".
    ''' </summary>
    Public Function FormattedTotalRefInText(ByVal s As String) As String

        Try
            Dim sFormat As String

            sFormat = tbCitationFormat.Lines(1)
            sFormat = Regex.Replace(sFormat, "{.*}", "")


            s = Regex.Replace(sFormat, "<.*>", s)

            ' A leading ^ requests superscript: that ^ is cut from the result and the rest wrapped
            ' in RTF superscript words, so "^[<n>]" with "3" returns "\super [3]\nosupersub".
            If Mid(sFormat, 1, 1) = "^" Then
                Return "\super " & Mid(s, 2, Len(s) - 1) & "\nosupersub"
            Else
                Return s
            End If

        Catch ex As Exception

            MyLog("Error...FormattedTotalRefInText")
            Return ""
        End Try

    End Function


    Private Sub tsbCheckCompatibility_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim bTC As Boolean = False
        ' NormalizeENDataFields receives the tracking setting before it is switched off below.
        NormalizeENDataFields(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        With Globals.ThisAddIn.Application.ActiveDocument
            bTC = .TrackRevisions
            ' With tracking off, the field rewrites are not recorded as revisions; Finally
            ' restores the saved setting even after Exit Sub or an exception.
            .TrackRevisions = False

            Try

                For Each fld As Microsoft.Office.Interop.Word.Field In .Fields
                    ' may latter use "updateResult" but certain fields may interfere such as merge fields and REF fields.
                    If IsNothing(fld.Code.Text) = False Then
                        Dim sCode As String = fld.Code.Text
                        If Regex.IsMatch(sCode, "ADDIN .*CITE.DATA") Then
                            fld.Result.HighlightColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdYellow
                        ElseIf bEN = True Then
                            sCode = Regex.Replace(sCode, "FS.CITE", "EN.CITE")
                            FS2EN(sCode)
                            fld.Code.Text = sCode
                        ElseIf EN2FS(sCode) = True Then
                            ' A field with nothing to convert, such as one already in FS form, is left.
                            If sCode <> fld.Code.Text Then fld.Code.Text = " ADDIN FS.CITE <FSCite>" & sCode & "</FSCite>"
                        ElseIf Regex.IsMatch(sCode, "ADDIN") Then
                            ' This also catches fields whose prefix EN2FS rejects or on which it
                            ' failed.
                            fld.Result.HighlightColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdYellow
                        End If
                    End If
                Next
                Exit Sub

            Catch ex As Exception
                MyLog("Error...tsbCheckCompatibility_Click")

            Finally
                .TrackRevisions = bTC

            End Try
        End With
    End Sub


    ''' <summary>
    ''' Returns True for FS, EN and REFMGR cite fields, replacing sText in place with the
    ''' concatenated sDB records of their entries; any other prefix returns False.
    ''' </summary>
    Public Function EN2FS(ByRef sText As String) As Boolean

        Try

            Dim sAuthor, sYear, sJournal, sTitle, sPages, sVolume, sAccNum As String

            sAuthor = ""
            sYear = ""
            sTitle = ""
            sPages = ""
            sVolume = ""


            Dim sRefArray As String
            Dim sRefList() As String

            ' The prefix lies between "ADDIN " and the last ".CITE", so " ADDIN EN.CITE ..."
            ' yields "EN".
            sRefArray = Regex.Match(sText, "ADDIN (.*)\.CITE").Groups(1).Value

            If sRefArray = "FS" Or sRefArray = "EN" Then
                ' With no Cite entry, True is still returned with sText unchanged, which the
                ' caller treats as nothing to convert.
                If Regex.IsMatch(sText, "<Cite") Then


                    ' Text before the first <Cite is dropped, so the split's empty first piece is
                    ' skipped below.
                    sText = Regex.Match(sText, "(<Cite.*)").Groups(1).Value
                    sRefList = Regex.Split(sText, "<Cite")
                    sText = ""

                    For Each sRef As String In sRefList

                        If sRef <> "" Then
                            sAuthor = Regex.Match(sRef, "<Author>(.*)</Author>").Groups(1).Value
                            HTML2Txt(sAuthor)
                            sYear = Regex.Match(sRef, "<Year>(.*)</Year>").Groups(1).Value
                            sTitle = Regex.Match(sRef, "<title>(.*)</title>", RegexOptions.IgnoreCase).Groups(1).Value
                            HTML2Txt(sTitle)
                            sVolume = Regex.Match(sRef, "<volume>(.*)</volume>", RegexOptions.IgnoreCase).Groups(1).Value
                            sPages = Regex.Match(sRef, "<pages>(.*)</pages>", RegexOptions.IgnoreCase).Groups(1).Value
                            sAccNum = Regex.Match(sRef, "<accession-num>(.*)</accession-num>", RegexOptions.IgnoreCase).Groups(1).Value
                            sJournal = Regex.Match(sRef, "<full-title>(.*?)</full-title>", RegexOptions.IgnoreCase).Groups(1).Value
                            If sJournal = "" Then
                                sJournal = Regex.Match(sRef, "<SECONDARY_TITLE>(.*?)</SECONDARY_TITLE>", RegexOptions.IgnoreCase).Groups(1).Value
                            End If
                            HTML2Txt(sJournal)

                            Dim sAuthor1 As String
                            sAuthor1 = Regex.Match(sRef, "<authors>(.*)</authors>", RegexOptions.IgnoreCase).Groups(1).Value
                            sAuthor1 = Regex.Replace(sAuthor1, "</author>", "", RegexOptions.IgnoreCase)

                            ' "<author>A<author>B" splits into "", "A" and "B", so Count - 1 is
                            ' the author count passed on.
                            Dim aarray() As String = Regex.Split(sAuthor1, "<author>", RegexOptions.IgnoreCase)

                            Dim iPos As Integer
                            ' A non-negative iPos after AddRef is used as the index of the sDB
                            ' record to append.
                            iPos = -1


                            AddRef(sAuthor, sYear, aarray, aarray.Count - 1, sTitle, sJournal, sVolume, sPages, sAccNum, "", "", iPos, "", "", 0)
                            If iPos >= 0 Then
                                sText = sText & sDB(iPos)

                            End If

                        End If
                    Next
                End If
                Return True


            ElseIf sRefArray = "REFMGR" Then
                If Regex.IsMatch(sText, "<Cite") Then


                    sText = Regex.Match(sText, "(<Cite.*)").Groups(1).Value
                    sRefList = Regex.Split(sText, "<Cite")
                    sText = ""

                    For Each sRef As String In sRefList

                        If sRef <> "" Then
                            sAuthor = Regex.Match(sRef, "<Author>(.*)</Author>").Groups(1).Value
                            sYear = Regex.Match(sRef, "<Year>(.*)</Year>").Groups(1).Value
                            sTitle = Regex.Match(sRef, "<Title_Primary>(.*)</Title_Primary>").Groups(1).Value
                            ' A title with inner markup keeps the first text between tags, so
                            ' "<style>Foo</style>" gives "Foo".
                            If Regex.IsMatch(sTitle, "<") Then
                                sTitle = Regex.Match(sTitle, ">(.*?)<").Groups(1).Value
                            End If
                            HTML2Txt(sTitle)

                            sVolume = Regex.Match(sRef, "<Volume>(.*)</Volume>").Groups(1).Value
                            Dim sPage1, sPage2 As String
                            sPage1 = Regex.Match(sRef, "<Start_Page>(.*)</Start_Page>").Groups(1).Value
                            sPage2 = Regex.Match(sRef, "<End_Page>(.*)</End_Page>").Groups(1).Value
                            sPages = ""
                            ' A start page without an end page still gives a trailing dash, as in
                            ' "12-".
                            If sPage1 <> "" Then
                                sPages = sPage1 & "-" & sPage2
                            End If

                            sAccNum = Regex.Match(sRef, "Web_URL>PM:(.*)</Web_URL>").Groups(1).Value
                            sJournal = Regex.Match(sRef, "<Periodical>(.*?)</Periodical>").Groups(1).Value


                            Dim sAuthor1 As String
                            ' The whole match keeps its tags, so the split again yields an empty
                            ' first piece, matching Count - 1.
                            sAuthor1 = Regex.Match(sRef, "(<Authors_Primary>.*</Authors_Primary>)").Value


                            sAuthor1 = Regex.Replace(sAuthor1, "</Authors_Primary>", "")

                            Dim aarray() As String = Regex.Split(sAuthor1, "<Authors_Primary>")
                            Dim iPos As Integer
                            iPos = -1
                            AddRef(sAuthor, sYear, aarray, aarray.Count - 1, sTitle, sJournal, sVolume, sPages, sAccNum, "", "", iPos, "", "", 0)
                            If iPos >= 0 Then
                                sText = sText & sDB(iPos)

                            End If

                        End If
                    Next
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' After an exception the function returns False, the Boolean default, with sText
            ' possibly cleared or partly rebuilt.
            MyLog("Error...EN2FS")
        End Try

    End Function
    ''' <summary>
    ''' Rewrites FS citation markup in sText into EN record layout in place; an exception is logged
    ''' and keeps the replacements already done.
    ''' </summary>
    Public Sub FS2EN(ByRef sText As String)
        Try
            sText = Regex.Replace(sText, "<MedCite>", "<Cite ExcludeYear=""1"">")

            ' Each tag name passes through FS2ENEvaluator; the later steps match case-sensitive
            ' names such as </authors>, so they depend on the names this pass leaves.
            sText = Regex.Replace(sText, "(</?)(.*?)(>)", AddressOf FS2ENEvaluator)

            ' Each </Year> opens a record and its contributors block, which the next steps close
            ' in order after </authors>, </title> and </full-title>.
            sText = Regex.Replace(sText, "</Year>", "</Year><RecNum>1</RecNum><record><rec-number>1</rec-number><ref-type name=""Journal Article"">17</ref-type><contributors>")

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
