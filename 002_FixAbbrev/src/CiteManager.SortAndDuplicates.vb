Imports Microsoft.Office.Interop
Imports word = Microsoft.Office.Interop.Word
Imports System.Security
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region "Introduction"
#End Region


#Region "Common"



    'Array sort routines
    '-----------------------------------------------------------
    'Sort Database routine following a number array
    'Sort Database routine following a string array
    'Sort 1 Index (number between square brackets is the citation number in the order of citation, up or down

    'Sort 2 Author (sort alphabetically within each author section)

    'Sort 3 Year with latest on top

    Private Sub tsbSortYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortYear.Click
        RemoveDuplicateReferences()
        Sort3YearDown()
        If clbDatabase.HeadingsOn = True Then : HeadingsOn()
        End If
        clbDatabase.SortMethod = 3
        tsbSortYearAscending.Image = My.Resources.IconSortYearUp24
        tsbSortYear.Image = My.Resources.IconSorYearDownPressed24
        tsbSortIndex.Image = My.Resources.IconSortIndex24
        tsbSortAuthor.Image = My.Resources.IconSortAuthor24
    End Sub
    'Sort 4 Year with latest on bottom
    Public Sub Sort4YearUp()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            Dim n(nCount) As Integer
            For i As Integer = 0 To nCount
                n(i) = Val(Regex.Match(clbDatabase.GetText(i), "\[(\d+)").Groups(1).Value)
                If n(i) = 0 Then
                    n(i) = nCount + 1 'prevents sort errors...see above
                End If
            Next
            ' Same keys as Sort3YearDown with the order reversed.
            SortDBn(n, nCount, False)
        Catch ex As Exception
            MyLog("Error...ToolStripButton1_Click")
        End Try
    End Sub

    Private Sub tsbSortYearAscending_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSortYearAscending.Click
        RemoveDuplicateReferences()
        Sort4YearUp()
        If clbDatabase.HeadingsOn = True Then : HeadingsOn()
        End If
        clbDatabase.SortMethod = 4
        tsbSortYearAscending.Image = My.Resources.IconSortYearUpPressed24
        tsbSortYear.Image = My.Resources.IconSorYearDown24
        tsbSortIndex.Image = My.Resources.IconSortIndex24
        tsbSortAuthor.Image = My.Resources.IconSortAuthor24
    End Sub
#End Region

    ''' <summary>Removes all reference duplicates</summary>
    Public Sub RemoveDuplicateReferences2()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            ' Walking down from the end means a removal only shifts indices that were already
            ' visited. The later copy of a record is removed and the earliest one is kept.
            For i As Integer = nCount To 0 Step -1
                For nn As Integer = i - 1 To 0 Step -1
                    If sDB(i) = sDB(nn) Then
                        sDB.RemoveAt(i)
                        clbDatabase.Items.RemoveAt(i)
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            MyLog("Error...RemoveDuplicateReferences")
        End Try
    End Sub
#Region "remove duplicates"

    'Modified routine to remove duplicates
    'Checks for duplicates of an entry (now first based on a revision > 0 since previously added only version of duplicate has revision)

    ''' <summary>Removes all reference duplicates</summary>
    Public Sub RemoveDuplicateReferences()
        Try
            Dim nCount As Integer = clbDatabase.Items.Count - 1
            For i As Integer = nCount To 0 Step -1
                'Start from the top of the list. Do a quick check on the revision property
                'Unfortunately, this property is not always reliable (e.g. when deleting a record it goes to 0 and its copy keeps the old nr of revisions)
                If clbDatabase.GetProperty(i, pNotHeading) = 0 Then
                    clbDatabase.Items.RemoveAt(i)
                    sDB.RemoveAt(i)
                Else
                    ' Only records with identical full text count as duplicates. The later one
                    ' goes, at the same index in sDB and the list.
                    For nn As Integer = i - 1 To 0 Step -1
                        If sDB(i) = sDB(nn) Then
                            sDB.RemoveAt(i)
                            clbDatabase.Items.RemoveAt(i)
                            Exit For
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            MyLog("Error...RemoveDuplicateReferences")
        End Try
    End Sub

#End Region

End Class
