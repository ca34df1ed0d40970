' Edits named citation templates that are all kept in one settings string, with entries separated
' by "/" and each made of a name followed by up to four brace-wrapped template lines. Picking an
' entry in the combo box loads its lines into the text box and remembers its index. The add, save
' and remove labels rebuild that settings string, but only the save label and the OK button write
' it to disk. Every selection and every text edit runs sRef through FormattedRef, which fills the
' first template line with the reference's tagged fields and shows the result as RTF in the
' preview box.
Imports System.Text.RegularExpressions

Public Class DesignCitationFormat

    ''' <summary>
    ''' Writes to disk every settings change made while the dialog was open, including adds and
    ''' removes that the save label never stored.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        My.Settings.Save()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without calling Save, so changes already made to My.Settings stay in memory and are
    ''' not written to disk from here.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Index of the entry that was last loaded; save uses it to find the stored entry even after
    ''' the combo text has been edited into a new name.
    ''' </summary>
    Private nSelectedIndex As Integer
    ''' <summary>
    ''' Set while save renames the combo item, so that the selection event this may raise does not
    ''' reload the text box from the old settings.
    ''' </summary>
    Private bInternalCitationFormatChange As Boolean = False
    Private Sub cmbCitationFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCitationFormat.SelectedIndexChanged
        If Not bInternalCitationFormatChange Then
            Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
            Dim sCitationFormats() As String = Regex.Split(sCitationFormat, "/")
            Dim sCitationFormatLine As String
            For Each sCitationFormatLine In sCitationFormats
                ' The name is everything before the first "{"; a line with no "{" gets an empty
                ' name.
                Dim sCurCitationFormat As String = Regex.Match(sCitationFormatLine, "(.*?){").Groups(1).Value
                If sCurCitationFormat = cmbCitationFormat.Text Then
                    ' The greedy group runs to the last "}"; e.g. "Nature{AU YR}{JN}" gives "AU
                    ' YR}{JN", dropping "{" gives "AU YR}JN", and splitting on "}" gives the lines
                    ' "AU YR" and "JN".
                    sCitationFormatLine = Regex.Match(sCitationFormatLine, ".*?{(.*)}").Groups(1).Value
                    sCitationFormatLine = Regex.Replace(sCitationFormatLine, "{", "")
                    tbCitationFormat.Lines = Regex.Split(sCitationFormatLine, "}")
                    Exit For
                End If
            Next

            nSelectedIndex = cmbCitationFormat.SelectedIndex

            ' \plain resets formatting, so only the control words produced by FormattedRef style
            ' the preview.
            rtbExample.Rtf = "{\rtf1\ansi\plain " & FormattedRef() & "}"
        End If
    End Sub

    Private Sub lblEditCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblAddCitationFormat.Click
        Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
        ' Selecting the new item fires the selection handler, which loads four empty lines,
        ' because splitting "}}}" yields four empty strings.
        My.Settings.CitationFormat = sCitationFormat & "/New Entry{}{}{}{}"
        cmbCitationFormat.Items.Add("New Entry")
        cmbCitationFormat.SelectedIndex = cmbCitationFormat.Items.Count - 1
    End Sub

    Private Sub lblSaveCitationFormats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSaveCitationFormats.Click
        Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
        Dim sCitationFormats() As String = Regex.Split(sCitationFormat, "/")
        sCitationFormat = ""
        Dim sCitationFormatLine As String
        For Each sCitationFormatLine In sCitationFormats
            Dim sCurCitationFormat As String = Regex.Match(sCitationFormatLine, "(.*?){").Groups(1).Value
            ' Matches on the stored name of the remembered item, because cmbCitationFormat.Text
            ' may already hold the new name.
            If sCurCitationFormat = cmbCitationFormat.Items(nSelectedIndex) Then
                sCurCitationFormat = cmbCitationFormat.Text
                bInternalCitationFormatChange = True

                cmbCitationFormat.Items(nSelectedIndex) = cmbCitationFormat.Text
                bInternalCitationFormatChange = False

                Dim i As Integer
                ' At most the first four text-box lines are stored (indices 0 to 3), and an empty
                ' text box stores a single "{}".
                Dim nTmp As Integer = tbCitationFormat.Lines.Count - 1
                If nTmp > 3 Then
                    nTmp = 3
                End If
                If nTmp < 0 Then
                    sCurCitationFormat = sCurCitationFormat & "{}"
                Else
                    For i = 0 To nTmp
                        sCurCitationFormat = sCurCitationFormat & "{" & tbCitationFormat.Lines(i) & "}"
                    Next
                End If

                If sCitationFormat = "" Then
                    sCitationFormat = sCurCitationFormat
                Else
                    sCitationFormat = sCitationFormat & "/" & sCurCitationFormat
                End If
            Else
                ' Other entries are copied unchanged, and the first kept entry gets no leading
                ' "/".
                If sCitationFormat = "" Then
                    sCitationFormat = sCitationFormatLine
                Else
                    sCitationFormat = sCitationFormat & "/" & sCitationFormatLine
                End If
            End If
        Next
        My.Settings.CitationFormat = sCitationFormat
        My.Settings.Save()
    End Sub

    Private Sub lblRemoveCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRemoveCitationFormat.Click
        Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
        Dim sCitationFormats() As String = Regex.Split(sCitationFormat, "/")
        sCitationFormat = ""
        Dim sCitationFormatLine As String
        For Each sCitationFormatLine In sCitationFormats
            Dim sCurCitationFormat As String = Regex.Match(sCitationFormatLine, "(.*?){").Groups(1).Value
            ' Every entry whose name equals the combo text is dropped, not only the selected one.
            If sCurCitationFormat <> cmbCitationFormat.Text Then
                If sCitationFormat = "" Then
                    sCitationFormat = sCitationFormatLine
                Else
                    sCitationFormat = sCitationFormat & "/" & sCitationFormatLine
                End If
            End If
        Next
        ' Only the in-memory setting changes here; it reaches disk through the save label or OK.
        My.Settings.CitationFormat = sCitationFormat
        Dim i As Integer
        ' Only the first combo item with that text is removed.
        For i = 0 To cmbCitationFormat.Items.Count - 1
            If cmbCitationFormat.Items(i) = cmbCitationFormat.Text Then
                cmbCitationFormat.Items.RemoveAt(i)
                Exit For
            End If
        Next
        If cmbCitationFormat.SelectedIndex < 0 AndAlso cmbCitationFormat.Items.Count > 0 Then
            cmbCitationFormat.SelectedIndex = 0
        End If
    End Sub

    Private Sub tbCitationFormat_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCitationFormat.TextChanged
        rtbExample.Rtf = "{\rtf1\ansi\plain " & FormattedRef() & "}"
    End Sub

    ''' <summary>
    ''' Set by the caller to a tagged reference (&lt;AU1&gt;, &lt;YR&gt;, &lt;TI&gt;, &lt;VO&gt;,
    ''' &lt;PG&gt;, &lt;JN&gt;, &lt;AUS&gt;, optional leading "PST - "); each greedy (.*) runs to
    ''' the last closing tag of its kind.
    ''' </summary>
    Public sRef As String
    Public Function FormattedRef() As String
        'This macro is called when a reference?s citation formatting is changed. We want to
        'allow the user to change this citation format many different ways, and to propagate
        'those changes to existing citations in the document. 
        Try
            Dim sFirstAuthor As String = ""
            Dim sYear As String = ""
            Dim sTitleFL As String = ""
            Dim sTopBarYear As String = ""
            Dim sAuthors As String = ""
            Dim sJournal As String = ""
            Dim sPages As String = ""
            Dim sVolume As String = ""
            Dim sPST As String = ""

            sFirstAuthor = Regex.Match(sRef, "<AU1>(.*)</AU1>").Groups(1).Value
            sYear = Regex.Match(sRef, "<YR>(.*)</YR>").Groups(1).Value
            ' A trailing lowercase letter is removed from the year, e.g. "2005a" becomes "2005".
            If Regex.IsMatch(sYear, "[a-z]\z") Then
                sYear = Regex.Match(sYear, "(.*)[a-z]").Groups(1).Value
            End If

            sTitleFL = Regex.Match(sRef, "<TI>(.*)</TI>").Groups(1).Value
            sVolume = Regex.Match(sRef, "<VO>(.*)</VO>").Groups(1).Value
            sPages = Regex.Match(sRef, "<PG>(.*)</PG>").Groups(1).Value
            sJournal = Regex.Match(sRef, "<JN>(.*)</JN>").Groups(1).Value
            sAuthors = Regex.Match(sRef, "<AUS>(.*)</AUS>").Groups(1).Value
            sPST = Regex.Match(sRef, "^PST - (.*)").Groups(1).Value

            sTopBarYear = "[" & sYear & " " & sFirstAuthor & "] " & sTitleFL

            'Process citation format.
            sAuthors = Regex.Replace(sAuthors, "<AU1>", "")


            If sPST = "aheadofprint" Then
                sPages = "(online-in press)"
            End If

            ' Only the first template line is rendered; an empty text box makes Lines(0) throw,
            ' and the Catch then returns "".
            Dim sCitationFormat As String = tbCitationFormat.Lines(0)
            'Are we only selecting a subset of authors?
            Dim nFirstAuthor As Integer = 0
            Dim nLastAuthor As Integer = 0
            ' E.g. "AU3>6 (YR)" sets nFirstAuthor 3 and nLastAuthor 6 and leaves "AU (YR)".
            If Regex.IsMatch(sCitationFormat, "AU(\d+)>(\d+)") Then
                'Get first and last author numbers.
                nFirstAuthor = Val(Regex.Match(sCitationFormat, "AU(\d+)>(\d+)").Groups(1).Value)
                nLastAuthor = Val(Regex.Match(sCitationFormat, "AU(\d+)>(\d+)").Groups(2).Value)

                'Strip for future processing.
                sCitationFormat = Regex.Replace(sCitationFormat, "(AU)(\d+)>(\d+)", "$1")
            End If

            Dim sAuthorDelimiter As String
            sAuthorDelimiter = ", "
            ' E.g. "AU<;>" makes the delimiter "; " instead of ", ".
            If Regex.IsMatch(sCitationFormat, "AU<.>") Then
                sAuthorDelimiter = Regex.Match(sCitationFormat, "AU<(.)>").Groups(1).Value & " "
                sCitationFormat = Regex.Replace(sCitationFormat, "(AU)<.>", "$1")
            End If

            ' "1" stands for no letter given and falls through to Case Else.
            Dim sPagePrefix As String = "1"
            If Regex.IsMatch(sCitationFormat, "PG[a-z]") Then
                sPagePrefix = Regex.Match(sCitationFormat, "PG([a-z])").Groups(1).Value
                sCitationFormat = Regex.Replace(sCitationFormat, "(PG)[a-z]", "$1")
            End If

            ' Every run of capitals becomes a placeholder, e.g. "AU (YR) iJN" becomes "{AU} ({YR})
            ' i{JN}".
            sCitationFormat = Regex.Replace(sCitationFormat, "([A-Z]+)", "{$1}")

            ' A lowercase letter just before a placeholder becomes an RTF control word around it:
            ' "\" is literal and ${F} is the letter, so "i{JN}" becomes "\i {JN}\i0" (italic).
            sCitationFormat = Regex.Replace(sCitationFormat, "(?<F>[a-z])({.*?})", "\${F} $1\${F}0")

            ' Periods after initials are removed, e.g. "J. A. " becomes "JA", and commas are
            ' dropped.
            sAuthors = Regex.Replace(sAuthors, "([A-Z])\. *", "$1")
            sAuthors = Regex.Replace(sAuthors, ",", "")
            sAuthors = Regex.Replace(sAuthors, "<AU>", "")
            Dim sAuthor() As String
            sAuthor = Regex.Split(sAuthors, "</AU>")
            Dim nAuthorOut As Integer
            Dim sTmp As String = ""
            ' The split leaves an empty last element after the final </AU>, so Count - 1 is the author count.
            If nFirstAuthor > 0 And sAuthor.Count - 1 > nLastAuthor Then
                nAuthorOut = nFirstAuthor
                sTmp = "et. al."
            Else
                nAuthorOut = sAuthor.Count
            End If
            sAuthors = ""
            Dim i As Integer
            For i = 0 To nAuthorOut - 1
                sAuthors = sAuthors & sAuthor(i) & sAuthorDelimiter
            Next
            sAuthors = sAuthors & sTmp
            ' Removes the delimiter left at the end, e.g. "A, B, , " becomes "A, B"; it also
            ' removes the final period of "et. al.".
            sAuthors = Regex.Replace(sAuthors, "[^\w]*\z", "")

            sCitationFormat = Regex.Replace(sCitationFormat, "{AU}", sAuthors)
            sCitationFormat = Regex.Replace(sCitationFormat, "{YR}", sYear)
            sCitationFormat = Regex.Replace(sCitationFormat, "{JN}", sJournal)
            sCitationFormat = Regex.Replace(sCitationFormat, "{VO}", sVolume)
            If InStr(sPages, "-") Then
                'Figure out which is the first page excluding leading zeros.
                Dim sFirstPage As String
                Dim sLastPage As String
                ' E.g. "1234-56" gives first "1234" and last "56"; with several hyphens, the first
                ' part runs to the last hyphen and the last part starts after the first hyphen.
                sFirstPage = Regex.Match(sPages, "(.*)-").Groups(1).Value
                sLastPage = Regex.Match(sPages, "-(.*)").Groups(1).Value

                Dim nFirstPage As Integer
                Dim nLastPage As Integer
                nFirstPage = Val(sFirstPage)
                nLastPage = Val(sLastPage)
                'Convert first and last page numbers into numbers and then compare, if last page is smaller they
                'must have dropped the leading digits. For straight number math, we don?t want the leading zeros
                'dropped.
                If nLastPage < nFirstPage And Len(sLastPage) < Len(sFirstPage) Then
                    sLastPage = Mid(sFirstPage, 1, Len(sFirstPage) - Len(sLastPage)) & sLastPage
                End If

                'Create the first page:last page format. If the first page is a? they only want to show the first
                'page number, if they select f for ?first page only? then they only want the first page.
                Select Case sPagePrefix
                    ' E.g. "1234" and "1256" differ at j = 3, so the last page is cut to "56",
                    ' giving "1234-56"; if no digit differs, the last page is kept whole.
                    Case "a"
                        Dim j As Integer
                        For j = 1 To sFirstPage.Length
                            If Mid(sLastPage, j, 1) <> Mid(sFirstPage, j, 1) Then
                                sLastPage = Mid(sLastPage, j, Len(sLastPage) - j + 1)
                                Exit For
                            End If
                        Next
                        sPages = sFirstPage & "-" & sLastPage
                    Case "f"
                        sPages = sFirstPage
                    Case Else
                        sPages = sFirstPage & "-" & sLastPage
                End Select
            End If
            sCitationFormat = Regex.Replace(sCitationFormat, "{PG}", sPages)
            sCitationFormat = Regex.Replace(sCitationFormat, "{TI}", sTitleFL)
            'Get rid of extra punctuation caused by missing pieces in the template.
            sCitationFormat = Regex.Replace(sCitationFormat, "(\. *|, *|; *|: *)(\.|;|,|:)", "$2")

            FormattedRef = sCitationFormat
        Catch ex As Exception
            FormattedRef = ""

        End Try
    End Function
    Private Sub DesignCitationFormat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Late-bound BackColor on whichever label raised the event, so it shows orange-red while
    ''' pressed and turns transparent again on release.
    ''' </summary>
    Private Sub lblAddCitationFormat_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblSaveCitationFormats.MouseDown, lblAddCitationFormat.MouseDown, lblRemoveCitationFormat.MouseDown
        sender.backcolor = Color.OrangeRed
    End Sub

    Private Sub lblAddCitationFormat_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblSaveCitationFormats.MouseUp, lblAddCitationFormat.MouseUp, lblRemoveCitationFormat.MouseUp
        sender.backcolor = Color.Transparent
    End Sub
End Class
