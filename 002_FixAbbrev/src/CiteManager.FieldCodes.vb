' Builds the citation text shown for field codes and merges citation markup between codes.
' FixsFieldRef splits a "/"-separated reference list and either formats numbers, handing lists of
' two or more to FixRefResult to sort them and collapse runs into ranges, or joins sorted names
' with commas and " and ". FixTextTypeRefResult joins the bracketed text of 1-based entries,
' CombineFieldCodes copies missing "<MedCite" entries from one code into another, and
' InTextFormattedRef fills a template from an item of sDB. Errors are logged through MyLog instead
' of being raised.
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Word = Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions


Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl



    Public Sub FixsFieldRef(ByRef sFieldRef As String, Optional ByVal sType As String = "")
        Try


            ' Element 0 is skipped in both branches; with a leading "/" it is the empty piece
            ' before the first separator.
            Dim sRefs() As String = Regex.Split(sFieldRef, "/")
            If sType = "N" Then
                Dim nRefN As Integer = sRefs.Count - 1
                ' The array gets one slot more than the loop fills, so nRefNums(nRefN) stays 0;
                ' FixRefResult sorts that 0 to index 0 and reads indices 1 to nRefN. Example:
                ' "/3/1/2" gives {3,1,2,0}, which sorts to {0,1,2,3} and yields "1-3".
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
                ' An empty leading piece sorts first, so indices 1 onward hold the names in order.
                ' If there are fewer than two pieces, sRefs(1) throws after sFieldRef was cleared,
                ' leaving it empty.
                Array.Sort(sRefs)
                sFieldRef = ""
                sFieldRef = sRefs(1)
                For i As Integer = 2 To sRefs.Count - 2
                    sFieldRef = sFieldRef & "," & sRefs(i)
                Next
                ' Two names give "A and B"; three give "A,B and C", with no space after the comma.
                If sRefs.Count > 2 Then sFieldRef = sFieldRef & " and " & sRefs(sRefs.Count - 1)
            End If
        Catch
            MyLog("Error...FixsFieldRef")
        End Try
    End Sub


    Public Function FixTextTypeRefResult(ByVal n As Integer, ByRef s() As String) As String
        'utility function to fix the field code for the final reference numbering when needed
        'main complication arise when multiple citations are placed as one field code
        'takes the input as an array of strings (s), ordered so that s(i)=position in text
        Try
            FixTextTypeRefResult = ""
            Select Case n
                Case 1
                    ' The greedy pattern keeps everything between the first "<" and the last ">"
                    ' of each entry.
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

    Public Sub CombineFieldCodes(ByRef sCode1 As String, ByRef sCode2 As String)
        Try
            ' A piece of sCode2 counts as already present when it is a substring of sCode1, so
            ' duplicates are not inserted twice.
            Dim sCode2Array() As String = Regex.Split(sCode2, "<MedCite")
            For Each s As String In sCode2Array
                If s <> "" Then
                    s = "<MedCite" & Regex.Replace(s, "</FSCite>", "")
                    If InStr(sCode1, s) Then
                        'this citation is already listed
                    Else
                        ' Regex.Replace inserts the piece before every "</FSCite>" in sCode1, not
                        ' just the last one.
                        sCode1 = Regex.Replace(sCode1, "</FSCite>", s & "</FSCite>")
                    End If
                End If
            Next
        Catch
            MyLog("Error...CombineFieldCodes")
        End Try
    End Sub

    Public Function FixRefResult(ByVal nRefN As Integer, ByRef nRefNums() As Integer) As String
        Try
            FixRefResult = ""
            ' The caller must supply at least nRefN+1 values, and the extra value has to sort
            ' lowest, because index 0 of the sorted copy is ignored.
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
                        ' with it, so {1,2,3,5} gives "1","-","3","5" and a pair such as 4,5 stays
                        ' "4,5".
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
                            ' Only the first "-" of a run is written; the next real number then
                            ' closes the range, as in "1-3,5".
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

    Public Function InTextFormattedRef(ByVal n As Integer, ByVal sOUTPUT As String) As String
        Try
            ' The loaded text must contain <YR> and <AUS> blocks; a missing one leaves that value
            ' empty.
            Dim sText As String = CStr(sDB.Item(n))

            Dim sYear As String = ""
            Dim sBaseAU As String = "" ' all authors

            'in text citation output
            sYear = Regex.Match(sText, ("<YR>(.*)</YR>")).Groups(1).Value
            sBaseAU = Regex.Match(sText, "<AUS>(.*)</AUS>").Groups(1).Value

            sBaseAU = Regex.Replace(sBaseAU, "<AU>", "")
            ' Collapses initials, so "Doe A.B." becomes "Doe AB" and the surname is the text
            ' before the first space.
            sBaseAU = Regex.Replace(sBaseAU, "([A-Z])\. *", "$1")
            sBaseAU = Regex.Replace(sBaseAU, ",", "")

            ' Splitting on the closing tag leaves an empty trailing element, so the count is
            ' authors plus one: more than 3 means three or more authors, and exactly 3 means two.
            Dim sAUIS() As String = Regex.Split(sBaseAU, ("</AU>"))

            Dim sFirstAU As String = Regex.Match(sAUIS(0), ("(.*?) ")).Groups(1).Value
            ' AU1 takes precedence; a template with both placeholders has only AU1 filled.
            If Regex.IsMatch(sOUTPUT, ("AU1")) Then
                sOUTPUT = Regex.Replace(sOUTPUT, ("AU1"), sFirstAU)
            ElseIf Regex.IsMatch(sOUTPUT, ("AU2")) Then
                If sAUIS.Count > 3 Then
                    sOUTPUT = Regex.Replace(sOUTPUT, ("AU2"), sFirstAU & " et. al.")
                ElseIf sAUIS.Count > 2 Then
                    sOUTPUT = Regex.Replace(sOUTPUT, ("AU2"), sFirstAU & " and " & Regex.Match(sAUIS(1), ("(.*?) ")).Groups(1).Value)
                Else
                    sOUTPUT = Regex.Replace(sOUTPUT, ("AU2"), sFirstAU)
                End If
            End If
            If Regex.IsMatch(sOUTPUT, ("YR")) Then sOUTPUT = Regex.Replace(sOUTPUT, ("YR"), sYear)
            InTextFormattedRef = sOUTPUT

        Catch
            MyLog("Error...InTextFormattedRef")
            InTextFormattedRef = ""
        End Try
    End Function

End Class
