' Turns tagged, delimited citation text into reference entries, and rewrites Word "ADDIN EN.CITE"
' fields so their data sits in the field code itself. XX2FS splits the input into records and
' pulls out each bibliographic field with Extractor. It strips markup with RemoveXML and HTML2Txt,
' passes the pieces to AddRef, and gathers the resulting sDB entries into the caller's text. The
' design-format click handler normalizes the selected field, shows it as a sample in the
' TestImportFormat dialog, and copies any edited format list back.
Imports Microsoft.Office.Interop
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region " Find/Replace "

    ''' <summary>
    ''' Each s* argument is an Extractor pattern (a tag name, "~"-separated alternatives, or a regex
    ''' with a capture group), and each i* argument holds its RegexOptions. sText is ByRef: on
    ''' return it holds the concatenated sDB entries that AddRef produced. The result is False when
    ''' the separator never matches; otherwise it reflects only the last non-empty record.
    ''' </summary>
    Public Function XX2FS(ByRef sText As String, ByRef sSep As String, ByRef sA As String, ByRef iA As Text.RegularExpressions.RegexOptions, _
        ByRef sY As String, ByRef iY As Text.RegularExpressions.RegexOptions, ByRef sT As String, ByRef iT As Text.RegularExpressions.RegexOptions, _
        ByRef sV As String, ByRef iV As Text.RegularExpressions.RegexOptions, ByRef sP As String, ByRef iP As Text.RegularExpressions.RegexOptions, _
        ByRef sPM As String, ByRef iPM As Text.RegularExpressions.RegexOptions, ByRef sJ As String, ByRef iJ As Text.RegularExpressions.RegexOptions, _
        ByRef sAL As String, ByRef iAL As Text.RegularExpressions.RegexOptions, ByRef sAs As String, ByRef iAs As Text.RegularExpressions.RegexOptions) As Boolean
        Try

            Dim sRefs As String = ""
            Dim sY1 As String = ""
            Dim sT1 As String = ""
            Dim sV1 As String = ""
            Dim sP1 As String = ""
            Dim sPM1 As String = ""
            Dim sPS1 As String = ""
            Dim sPE1 As String = ""
            Dim sJ1 As String = ""
            Dim sA1 As String = ""

            Dim sPageStart As String = ""
            Dim sPageEnd As String = ""

            ' -- Test for page start end
            If Regex.IsMatch(sP, "-") = True Then
                ' Both captures are greedy around a hyphen, so "a-b" gives the start pattern "a"
                ' and the end pattern "b", while "a-b-c" gives "a-b" and "b-c".
                sPageStart = Regex.Match(sP, "(.*)-").Groups(1).Value
                sPageEnd = Regex.Match(sP, "-(.*)").Groups(1).Value
            End If


            If Regex.IsMatch(sText, sSep) = True Then

                ' Text before the first separator is dropped, so the split's first element is
                ' empty and the check below skips it.
                sText = Regex.Match(sText, "(" & sSep & ".*)").Groups(1).Value

                Dim mArr() As String
                mArr = Regex.Split(sText, sSep)
                sText = ""
                For Each sLine As String In mArr
                    If sLine <> "" Then

                        sA1 = Extractor(sLine, sA, iA)
                        Call RemoveXML(sA1)
                        Call HTML2Txt(sA1)
                        sA1 = Trim(sA1)

                        sY1 = Extractor(sLine, sY, iY)
                        ' A missing year becomes "a", so the success test below can fail only on
                        ' the author or the title.
                        If sY1 = "" Then
                            sY1 = "a"
                        End If

                        sT1 = Extractor(sLine, sT, iT)
                        Call RemoveXML(sT1)
                        Call HTML2Txt(sT1)
                        ' Removes bracketed markers that contain "comment" with up to six
                        ' characters on each side, such as "[ comment ]".
                        sT1 = Regex.Replace(sT1, "\[.{0,6}comment.{0,6}\]", "")

                        sV1 = Extractor(sLine, sV, iV)
                        Call RemoveXML(sV1)
                        ' The match is greedy, so everything from the first "(" to the last ")"
                        ' goes; "12(3)" becomes "12".
                        sV1 = Regex.Replace(sV1, "\(.*\)", "")

                        ' A range is built only when a start page was found: start "12" with no
                        ' end gives "12-", and no start gives "" even if an end exists.
                        If Regex.IsMatch(sP, "-") = True Then
                            sPS1 = Extractor(sLine, sPageStart, iP)
                            Call RemoveXML(sPS1)
                            sPE1 = Extractor(sLine, sPageEnd, iP)
                            Call RemoveXML(sPE1)
                            If sPS1 <> "" Then
                                sP1 = sPS1 & "-" & sPE1
                            Else
                                sP1 = ""
                            End If
                        Else
                            sP1 = Extractor(sLine, sP, iP)
                            Call RemoveXML(sP1)
                        End If

                        sPM1 = Extractor(sLine, sPM, iPM)
                        Call RemoveXML(sPM1)

                        sJ1 = Extractor(sLine, sJ, iJ)
                        Call RemoveXML(sJ1)
                        ' Dots become spaces before trimming, so "J. Biol." becomes "J  Biol" with
                        ' the inner double space kept.
                        sJ1 = Regex.Replace(sJ1, "\.", " ")
                        sJ1 = Trim(sJ1)
                        Call HTML2Txt(sJ1)

                        sRefs = Extractor(sLine, sAL, iAL)
                        ' Opening author tags become "{}{}" markers and closing tags are dropped,
                        ' so after RemoveXML only the names and the markers remain.
                        sRefs = Regex.Replace(sRefs, "</" & sAs & ">", "", iAs)
                        sRefs = Regex.Replace(sRefs, "<" & sAs & ">", "{}{}", iAs)
                        Call RemoveXML(sRefs)

                        Dim mA() As String
                        ' Any text before the first author lands in element 0, which is why AddRef
                        ' receives mA.Count - 1. For example, "<au>X</au><au>Y</au>" splits into
                        ' "", "X", "Y", giving a count of 2.
                        mA = Regex.Split(sRefs, "{}{}", iAs)
                        Dim ID As Integer = -1
                        Call AddRef(sA1, sY1, mA, mA.Count - 1, sT1, sJ1, sV1, sP1, sPM1, "", "", ID, "", "", 0)
                        ' ID starts at -1, so a non-negative value means AddRef supplied an index
                        ' into sDB.
                        If ID >= 0 Then
                            sText = sText & sDB.Item(ID)
                        End If

                        ' This is reassigned for every record, so earlier records do not affect
                        ' the final result.
                        If sA1 = "" Or sY1 = "" Or sT1 = "" Then
                            XX2FS = False
                        Else
                            XX2FS = True
                        End If

                    End If
                Next

            Else
                Return False
            End If

        Catch ex As Exception
            ' The exception is swallowed, so the function returns whatever value was last
            ' assigned, or False if none was.
            Call Me.MyLog("Error...XX2FS")
        End Try

    End Function


    Public Sub RemoveXML(ByRef sText As String)
        Try
            ' The non-greedy match removes each tag separately; "<b>x</b>" becomes "x".
            sText = Regex.Replace(sText, "<.*?>", "")
        Catch ex As Exception
            Call Me.MyLog("Error...RemoveXML")
        End Try
    End Sub


    ''' <summary>
    ''' Returns capture group 1 of the first matching pattern, or "" when nothing matches or the
    ''' regex throws. A pattern with no parenthesized group is treated as a tag name and wrapped as
    ''' "&lt;name&gt;(.*)&lt;/name&gt;". With "~", the alternatives are tried in order, so
    ''' "au~author" tries &lt;au&gt; first and then &lt;author&gt;.
    ''' </summary>
    Public Function Extractor(ByRef sInput As String, ByRef sRegex As String, ByRef iOptions As System.Text.RegularExpressions.RegexOptions) As String
        Try

            Extractor = ""
            Dim r() As String
            If Regex.IsMatch(sRegex, "~") = True Then
                r = Regex.Split(sRegex, "~")
                For t As Integer = 0 To r.Count - 1
                    ' The capture is greedy: with two same-named tags on one line, the value runs
                    ' from the first opening tag to the last closing tag.
                    If Regex.IsMatch(r(t), "\(.*\)") = False Then r(t) = "<" & r(t) & ">(.*)</" & r(t) & ">"

                    If Regex.IsMatch(sInput, r(t), iOptions) = True Then

                        Return Regex.Match(sInput, r(t), iOptions).Groups(1).Value
                    End If
                Next
            Else

                If Regex.IsMatch(sRegex, "\(.*\)") = True Then
                    Return Regex.Match(sInput, sRegex, iOptions).Groups(1).Value
                Else
                    Return Regex.Match(sInput, "<" & sRegex & ">(.*)</" & sRegex & ">", iOptions).Groups(1).Value
                End If

            End If

        Catch ex As Exception
            Call Me.MyLog("Error...Extractor")
            Return ""
        End Try


    End Function

#End Region


#Region " Common Stuff "


#Region " Direct to Word "
    ''' <summary>
    ''' The value passed in is ignored. It is replaced by the document's tracking state, and the
    ''' Finally block restores that state once the rewrites, made with tracking off, are complete.
    ''' </summary>
    Public Sub NormalizeENDataFields(ByVal _bTrackRev As Boolean)
        Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument

        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try
            For Each f As Word.Field In doc.Fields
                If IsNothing(f.Code.Text) = False Then
                    Dim sFld As String = f.Code.Text
                    Try
                        ' The EN.CITE.DATA test must come first, because the plainer "ADDIN
                        ' EN.CITE" pattern also matches those codes. Since And does not
                        ' short-circuit, f.Data is read for every field.
                        If Regex.IsMatch(sFld, "ADDIN EN.CITE.DATA") = True And f.Data <> "" Then
                            Dim b As Byte() = System.Text.Encoding.Unicode.GetBytes(f.Data)
                            Dim fld As String = System.Text.Encoding.Default.GetString(b)
                            ' Characters C2 and C3 are UTF-8 lead bytes for code points 0080 to
                            ' 00FF, so each such pair is handed to Utf8PairEvaluator.
                            fld = Regex.Replace(fld, "([\xc2-\xc3].)", New MatchEvaluator(AddressOf Utf8PairEvaluator))
                            f.Code.Text = " ADDIN EN.CITE " & fld
                        ElseIf Regex.IsMatch(sFld, "ADDIN EN.CITE") = True And f.Code.Fields.Count > 0 Then
                            Dim b As Byte() = System.Text.Encoding.Unicode.GetBytes(f.Code.Fields(1).Data)
                            Dim fld As String = System.Text.Encoding.Default.GetString(b)
                            fld = Regex.Replace(fld, "([\xc2-\xc3].)", New MatchEvaluator(AddressOf Utf8PairEvaluator))
                            f.Code.Text = " ADDIN EN.CITE " & fld
                        End If
                    Catch ex As Exception
                        ' A failure on one field is reported in Msg, and the loop continues with
                        ' the next field.
                        Msg.Text = "Error NormalizeENDataFields_1"
                    End Try
                End If
            Next
        Catch ex As Exception
            Call Me.MyLog("Error...NormalizeENDataFields")
        Finally
            doc.TrackRevisions = _bTrackRev
        End Try

    End Sub

    ''' <summary>
    ''' Handles a single field with the same two cases and decoding as NormalizeENDataFields, but
    ''' leaves revision tracking as it is.
    ''' </summary>
    Public Sub NormalizeENDataFields2(ByVal fld As Word.Field)
        Try
            Dim sFld As String = fld.Code.Text
            Try
                If Regex.IsMatch(sFld, "ADDIN EN.CITE.DATA") = True And fld.Data <> "" Then
                    Try

                        Dim b As Byte() = System.Text.Encoding.Unicode.GetBytes(fld.Data)
                        Dim fStr As String = System.Text.Encoding.Default.GetString(b)
                        fStr = Regex.Replace(fStr, "([\xc2-\xc3].)", New MatchEvaluator(AddressOf Utf8PairEvaluator))
                        fld.Code.Text = " ADDIN EN.CITE " & fStr
                    Catch ex As Exception
                        Msg.Text = "Error NormalizeENDataFields2_2"
                    End Try
                ElseIf Regex.IsMatch(sFld, "ADDIN EN.CITE") = True And fld.Code.Fields.Count > 0 Then
                    Try
                        Dim b As Byte() = System.Text.Encoding.Unicode.GetBytes(fld.Code.Fields(1).Data)
                        Dim fStr As String = System.Text.Encoding.Default.GetString(b)
                        fStr = Regex.Replace(fStr, "([\xc2-\xc3].)", New MatchEvaluator(AddressOf Utf8PairEvaluator))
                        fld.Code.Text = " ADDIN EN.CITE " & fStr
                    Catch ex As Exception
                        Msg.Text = "Error NormalizeENDataFields2_3"
                    End Try
                End If
            Catch ex As Exception
                Msg.Text = "Error NormalizeENDataFields2_1"
            End Try
        Catch ex As Exception
            Call Me.MyLog("Error...NormalizeENDataFields2")
        End Try

    End Sub

#End Region

    Private Sub lblDesignImportFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDesignImportFormat.Click

        Try

            Dim x As New TestImportFormat
            Dim oField As Word.Field
            Dim oSel As Word.Selection = Globals.ThisAddIn.Application.Selection

            ' Only the first field in the selection is normalized and used as the sample; with no
            ' field, the sample box is not set here.
            If oSel.Fields.Count > 0 Then
                oField = oSel.Fields(1)

                NormalizeENDataFields2(oField)
                x.tbSampleField.Text = oField.Code.Text

            End If


            ' The dialog edits a copy of this control's format list. It is copied back only when
            ' the dialog returns OK, so Cancel leaves the list unchanged.
            x.cmbImportFormat.Items.Clear()
            For Each oo As Object In cmbImportFormat.Items

                x.cmbImportFormat.Items.Add(oo)
            Next
            x.cmbImportFormat.SelectedIndex = cmbImportFormat.SelectedIndex

            If x.ShowDialog = Windows.Forms.DialogResult.OK Then
                cmbImportFormat.Items.Clear()
                For Each oo As Object In x.cmbImportFormat.Items
                    cmbImportFormat.Items.Add(oo)
                Next
                cmbImportFormat.SelectedIndex = x.cmbImportFormat.SelectedIndex
            End If

            x.Dispose()

        Catch ex As Exception
            Call Me.MyLog("Error...lblDesignImportFormat_Click")
        End Try


    End Sub

#End Region


End Class
