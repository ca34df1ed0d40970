' Lets the user edit named citation formats kept in the single CitationFormat setting and shows
' each one as an RTF preview built from the tagged reference in sRef. The setting holds entries
' joined by "/", and each entry is a label followed by up to four brace-wrapped lines, for example
' "APA{AU. YR}{x}". Choosing a label loads its lines into tbCitationFormat. The add, save and
' remove handlers each rewrite the whole setting string and keep the combo box items in step. A
' selection change and every text edit both rebuild the preview through FormattedRef, which reads
' only the first format line.
Imports System.Text.RegularExpressions

Public Class DesignCitationFormat
    ''' <summary>
    ''' Index of the entry last loaded into the text box. Saving uses it to find that entry's old
    ''' label, because by then the combo text may already hold a new name.
    ''' </summary>
    Private nSelectedIndex As Integer
    ''' <summary>
    ''' Set only while the save handler renames a combo item, so any SelectedIndexChanged raised by
    ''' that rename neither reloads the text box nor resets nSelectedIndex.
    ''' </summary>
    Private bInternalCitationFormatChange As Boolean = False
    ''' <summary>
    ''' Tagged reference text read by FormattedRef. If it is Nothing, the Regex calls throw and the
    ''' preview comes out empty.
    ''' </summary>
    Public sRef As String

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' OK writes the settings itself; Cancel closes without calling Save.
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub cmbCitationFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCitationFormat.SelectedIndexChanged
        If bInternalCitationFormatChange = False Then
            Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
            For Each sFormat As String In Regex.Split(sCitationFormat, "/")
                ' The label is everything before the first "{", so an entry with no "{" yields an
                ' empty label.
                Dim sLabel As String = Regex.Match(sFormat, "(.*?){").Groups(1).Value
                If sLabel = cmbCitationFormat.Text Then
                    ' The greedy group runs to the last "}". For "APA{AU. YR}{x}" it captures "AU.
                    ' YR}{x", and stripping "{" then splitting on "}" gives the lines "AU. YR" and
                    ' "x". "New Entry{}{}{}{}" gives four empty lines.
                    sFormat = Regex.Match(sFormat, ".*?{(.*)}").Groups(1).Value
                    sFormat = Regex.Replace(sFormat, "{", "")
                    tbCitationFormat.Lines = Regex.Split(sFormat, "}")
                    Exit For
                End If
            Next

            nSelectedIndex = cmbCitationFormat.SelectedIndex

            rtbExample.Rtf = "{\rtf1\ansi\plain " & FormattedRef() & "}"
        End If
    End Sub
    Private Sub lblEditCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblAddCitationFormat.Click
        Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
        ' The new entry lives only in memory until the save label or OK calls Save. Selecting it
        ' raises SelectedIndexChanged, which loads its four empty lines.
        My.Settings.CitationFormat = sCitationFormat & "/New Entry{}{}{}{}"
        cmbCitationFormat.Items.Add("New Entry")
        cmbCitationFormat.SelectedIndex = cmbCitationFormat.Items.Count - 1
    End Sub

    Private Sub lblSaveCitationFormats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSaveCitationFormats.Click
        Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
        Dim aryCitationFormats() As String = Regex.Split(sCitationFormat, "/")
        sCitationFormat = ""
        For Each sFormat As String In aryCitationFormats
            Dim sLabel As String = Regex.Match(sFormat, "(.*?){").Groups(1).Value
            ' The match uses the label remembered by index, not the current combo text, so a name
            ' typed into the combo renames the entry.
            If sLabel = cmbCitationFormat.Items(nSelectedIndex) Then
                sLabel = cmbCitationFormat.Text
                bInternalCitationFormatChange = True
                cmbCitationFormat.Items(nSelectedIndex) = cmbCitationFormat.Text
                bInternalCitationFormatChange = False
                ' Lines beyond the fourth (indexes 0 to 3) are dropped, and an empty text box
                ' stores a single "{}".
                Dim iBody As Integer = tbCitationFormat.Lines.Count - 1
                If iBody > 3 Then iBody = 3
                If iBody < 0 Then
                    sLabel = sLabel & "{}"
                Else
                    For j As Integer = 0 To iBody
                        sLabel = sLabel & "{" & tbCitationFormat.Lines(j) & "}"
                    Next
                End If
                If sCitationFormat = "" Then
                    sCitationFormat = sLabel
                Else
                    sCitationFormat = sCitationFormat & "/" & sLabel
                End If
            Else
                If sCitationFormat = "" Then
                    sCitationFormat = sFormat
                Else
                    sCitationFormat = sCitationFormat & "/" & sFormat
                End If
            End If
        Next
        My.Settings.CitationFormat = sCitationFormat
        My.Settings.Save()
    End Sub

    Private Sub lblRemoveCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRemoveCitationFormat.Click
        Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
        Dim aryCitationFormats() As String = Regex.Split(sCitationFormat, "/")
        sCitationFormat = ""
        For Each sFormat As String In aryCitationFormats
            Dim sLabel As String = Regex.Match(sFormat, "(.*?){").Groups(1).Value
            ' Every entry whose label equals the combo text is dropped, so duplicates go together,
            ' while the loop below removes only the first matching combo item.
            If sLabel <> cmbCitationFormat.Text Then
                If sCitationFormat = "" Then
                    sCitationFormat = sFormat
                Else
                    sCitationFormat = sCitationFormat & "/" & sFormat
                End If
            End If
        Next
        My.Settings.CitationFormat = sCitationFormat
        For lItems As Integer = 0 To cmbCitationFormat.Items.Count - 1
            If cmbCitationFormat.Items(lItems) = cmbCitationFormat.Text Then
                cmbCitationFormat.Items.RemoveAt(lItems)
                Exit For
            End If
        Next

        ' Setting index 0 raises SelectedIndexChanged, which reloads the text box and preview for
        ' the remaining first entry.
        If cmbCitationFormat.SelectedIndex < 0 AndAlso cmbCitationFormat.Items.Count > 0 Then cmbCitationFormat.SelectedIndex = 0
    End Sub

    Private Sub tbCitationFormat_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCitationFormat.TextChanged
        rtbExample.Rtf = "{\rtf1\ansi\plain " & FormattedRef() & "}"
    End Sub

    ''' <summary>
    ''' Fills the first format line's field codes (AU, YR, JN, VO, PG, TI) from sRef and returns an
    ''' RTF fragment.
    ''' </summary>
    Public Function FormattedRef() As String
        ' Any exception returns "". One example is an empty text box, where Lines(0) has no
        ' element.
        Try
            Dim sName As String = ""
            Dim sYear As String = ""
            Dim sTitle As String = ""
            Dim sCite As String = ""
            Dim sVolume As String = ""
            Dim sPages As String = ""
            Dim sJournal As String = ""
            Dim sAuthorsSeparated As String = ""

            Dim sPubStatus As String = ""

            ' Each (.*) is greedy, so a repeated tag captures from its first opening tag to its
            ' last closing tag.
            sName = Regex.Match(sRef, "<AU1>(.*)</AU1>").Groups(1).Value
            sYear = Regex.Match(sRef, "<YR>(.*)</YR>").Groups(1).Value
            ' A trailing lowercase letter is dropped from the year, so "2001a" becomes "2001".
            If Regex.IsMatch(sYear, "[a-z]\z") Then
                sYear = Regex.Match(sYear, "(.*)[a-z]").Groups(1).Value
            End If
            sTitle = Regex.Match(sRef, "<TI>(.*)</TI>").Groups(1).Value
            sVolume = Regex.Match(sRef, "<VO>(.*)</VO>").Groups(1).Value
            sPages = Regex.Match(sRef, "<PG>(.*)</PG>").Groups(1).Value
            sJournal = Regex.Match(sRef, "<JN>(.*)</JN>").Groups(1).Value
            sAuthorsSeparated = Regex.Match(sRef, "<AUS>(.*)</AUS>").Groups(1).Value

            ' With no Multiline option, "^" matches only at the very start of sRef.
            sPubStatus = Regex.Match(sRef, "^PST - (.*)").Groups(1).Value
            sCite = "[" & sYear & " " & sName & "] " & sTitle


            sAuthorsSeparated = Regex.Replace(sAuthorsSeparated, "<AU1>", "")

            If sPubStatus = "aheadofprint" Then
                sPages = "(online-in press)"
            End If

            Dim sCiteFormatBody As String = tbCitationFormat.Lines(0)
            Dim iMaxAu As Integer = 0
            Dim iMaxAllowed As Integer = 0
            ' "AU3>6" means: when there are more than 6 authors, show the first 3 followed by "et.
            ' al.". The code is cut back to "AU" so the wrapping step below sees a bare field
            ' name.
            If Regex.IsMatch(sCiteFormatBody, "AU(\d+)>(\d+)") Then
                iMaxAu = Val(Regex.Match(sCiteFormatBody, "AU(\d+)>(\d+)").Groups(1).Value)
                iMaxAllowed = Val(Regex.Match(sCiteFormatBody, "AU(\d+)>(\d+)").Groups(2).Value)
                sCiteFormatBody = Regex.Replace(sCiteFormatBody, "(AU)(\d+)>(\d+)", "$1")
            End If

            Dim sDelim As String = ", "
            ' "AU<;>" sets the author delimiter to "; ". Without it the delimiter is ", ".
            If Regex.IsMatch(sCiteFormatBody, "AU<.>") Then
                sDelim = Regex.Match(sCiteFormatBody, "AU<(.)>").Groups(1).Value & " "
                sCiteFormatBody = Regex.Replace(sCiteFormatBody, "(AU)<.>", "$1")
            End If

            Dim sConfidence As String = "1"
            ' A lowercase letter after PG picks the page style used below. The default "1" falls
            ' to Case Else.
            If Regex.IsMatch(sCiteFormatBody, "PG[a-z]") Then
                sConfidence = Regex.Match(sCiteFormatBody, "PG([a-z])").Groups(1).Value
                sCiteFormatBody = Regex.Replace(sCiteFormatBody, "(PG)[a-z]", "$1")
            End If

            ' Modifiers are stripped first so digits, "<.>" and style letters are not left beside
            ' the braces. For example, "AU. YR" becomes "{AU}. {YR}".
            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "([A-Z]+)", "{$1}")
            ' A lowercase letter before a field becomes an RTF control word around it. For
            ' example, "b{JN}" becomes "\b {JN}\b0" (bold), and "i" gives italics.
            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "(?<F>[a-z])({.*?})", "\${F} $1\${F}0")

            ' Initials lose their periods and spaces, then commas go, so "Smith, J. R." becomes
            ' "Smith JR".
            sAuthorsSeparated = Regex.Replace(sAuthorsSeparated, "([A-Z])\. *", "$1")
            sAuthorsSeparated = Regex.Replace(sAuthorsSeparated, ",", "")
            sAuthorsSeparated = Regex.Replace(sAuthorsSeparated, "<AU>", "")

            Dim aryIndvAuthors() As String = Regex.Split(sAuthorsSeparated, "</AU>")
            Dim sEtAl As String = ""
            Dim iNumberAuthors As Integer
            ' The split leaves an empty last element after the final </AU>, so Count - 1 is the author count.
            If iMaxAu > 0 And aryIndvAuthors.Count - 1 > iMaxAllowed Then
                iNumberAuthors = iMaxAu
                sEtAl = "et. al."
            Else
                ' This count includes the empty element after the last "</AU>". Its extra
                ' delimiter is trimmed below.
                iNumberAuthors = aryIndvAuthors.Count
            End If
            sAuthorsSeparated = ""
            For I As Integer = 0 To iNumberAuthors - 1
                sAuthorsSeparated = sAuthorsSeparated & aryIndvAuthors(I) & sDelim
            Next
            sAuthorsSeparated = sAuthorsSeparated & sEtAl
            ' Trailing non-word characters are removed. With "AU1>1" and two authors, "Smith J,
            ' et. al." comes out as "Smith J, et. al".
            sAuthorsSeparated = Regex.Replace(sAuthorsSeparated, "[^\w]*\z", "")

            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "{AU}", sAuthorsSeparated)
            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "{YR}", sYear)
            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "{JN}", sJournal)
            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "{VO}", sVolume)

            ' InStr returns a position, and any non-zero position counts as True here.
            If InStr(sPages, "-") Then
                Dim sPageFirst As String = Regex.Match(sPages, "(.*)-").Groups(1).Value
                Dim sPageLast As String = Regex.Match(sPages, "-(.*)").Groups(1).Value

                Dim lPageFirst As Integer = Val(sPageFirst)
                Dim lPageLast As Integer = Val(sPageLast)
                ' A shortened last page borrows leading digits from the first page. For "123-45",
                ' 45 < 123 and length 2 < 3, so the last page becomes "1" & "45" = "145".
                If lPageLast < lPageFirst And Len(sPageLast) < Len(sPageFirst) Then
                    sPageLast = Mid(sPageFirst, 1, Len(sPageFirst) - Len(sPageLast)) & sPageLast
                End If
                ' Style "a" drops the leading digits the last page shares with the first, so
                ' "123-145" prints as "123-45". Style "f" keeps only "123", and any other value
                ' prints "123-145".
                Select Case sConfidence
                    Case "a"
                        For C As Integer = 1 To sPageFirst.Length
                            If Not Mid(sPageLast, C, 1) = Mid(sPageFirst, C, 1) Then
                                sPageLast = Mid(sPageLast, C, Len(sPageLast) - C + 1)
                                Exit For
                            End If
                        Next
                        sPages = sPageFirst & "-" & sPageLast
                    Case "f"
                        sPages = sPageFirst
                    Case Else
                        sPages = sPageFirst & "-" & sPageLast
                End Select
            End If

            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "{PG}", sPages)

            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "{TI}", sTitle)

            ' Punctuation, plus any spaces, that is directly followed by more punctuation gives
            ' way to the second mark. For example, a title ending in "." followed by a format "."
            ' yields a single ".".
            sCiteFormatBody = Regex.Replace(sCiteFormatBody, "(\. *|, *|; *|: *)(\.|;|,|:)", "$2")

            Return sCiteFormatBody
        Catch ex As Exception
            Return ""
        End Try


    End Function

    Private Sub DesignCitationFormat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub lblAddCitationFormat_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAddCitationFormat.MouseDown, lblRemoveCitationFormat.MouseDown, lblSaveCitationFormats.MouseDown
        ' sender is late-bound, so the same handler colours whichever of the three labels was
        ' pressed. MouseUp restores it to transparent.
        sender.backcolor = Color.OrangeRed
    End Sub

    Private Sub lblAddCitationFormat_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAddCitationFormat.MouseUp, lblRemoveCitationFormat.MouseUp, lblSaveCitationFormats.MouseUp
        sender.backcolor = Color.Transparent
    End Sub
End Class
