' Lets other code pass the panel a new reference record or a log message, and returns the
' highlighted references as one joined string. Setting sRef raises sRefChanged, whose handler
' rewrites the selected clbDatabase entry and its sDB record through ModifyCurrentRef. Tagged
' fields such as <YR> and <AU1> are read from record text with regular expressions. Resizing is
' debounced by a timer.
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word
Imports WordTools = Microsoft.Office.Tools.Word
Imports Microsoft.VisualStudio.Tools
Imports System.Text.RegularExpressions
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region "Events and Properties"
    Public WriteOnly Property sRef() As String
        Set(ByVal value As String)
            ' The value is not stored; the handler applies it to the selected list entry, so with
            ' nothing selected it has no effect.
            RaiseEvent sRefChanged(value, New System.EventArgs)
        End Set
    End Property
    Public WriteOnly Property sMyLog() As String
        Set(ByVal value As String)
            ooMyLog = AddressOf MyLog
            ' Invoke runs MyLog synchronously on the control's UI thread, so the log can be
            ' written from other threads.
            Me.Invoke(ooMyLog, value)
        End Set
    End Property
    Public ReadOnly Property sSelectedList() As String
        Get
            Dim sTold4Pt As String = ""
            For nCount As Integer = 0 To clbDatabase.Items.Count - 1
                ' Only entries with highlight color index 7 are collected, in list order and
                ' joined with "|"; with none, the result is an empty string.
                If clbDatabase.GetProperty(nCount, CustomCheckedListBox.DataIndex.HighlightColorIndex) = 7 Then
                    If sTold4Pt = "" Then
                        sTold4Pt = Get4PtData(nCount)
                    Else
                        sTold4Pt = sTold4Pt & "|" & Get4PtData(nCount)
                    End If
                End If
            Next

            Return sTold4Pt
        End Get
    End Property
    Public Function Get4PtData(ByVal nIndex As Integer) As String
        Dim sYr As String
        Get4PtData = ""
        ' A missing tag yields an empty group, so the output still contains the empty tag pair or
        ' an empty slot in the bracket.
        sYr = Regex.Match(sDB(nIndex), "<YR>(.*)</YR>").Groups(1).Value
        Get4PtData = Regex.Match(sDB(nIndex), "(<JN>.*</JN>)").Groups(1).Value
        Get4PtData = Get4PtData & "<YR>" & sYr & "</YR>"
        Get4PtData = Get4PtData & Regex.Match(sDB(nIndex), "(<VO>.*</VO>)").Groups(1).Value
        Get4PtData = Get4PtData & Regex.Match(sDB(nIndex), "(<PG>.*</PG>)").Groups(1).Value
        ' This matches the list text format from ModifyCurrentRef: YR 2001, AU1 Smith and TI Heart
        ' give <T>[2001 Smith] Heart</T>.
        Get4PtData = Get4PtData & "<T>" & "[" & sYr & " " & Regex.Match(sDB(nIndex), "<AU1>(.*)</AU1>").Groups(1).Value & "] " & Regex.Match(sDB(nIndex), "<TI>(.*)</TI>").Groups(1).Value & "</T>"
    End Function
    ' This should be the only code that changes the sRef... and doesn't call internalchange nor bhaschanged!
    Private Sub sRef_changed(ByVal sRef As String, ByVal e As System.EventArgs) Handles Me.sRefChanged
        Dim nIndex As Integer = clbDatabase.SelectedIndex
        If nIndex > -1 Then
            ModifyCurrentRef(sRef, nIndex)
        End If
    End Sub

    Sub ModifyCurrentRef(ByRef sRef As String, ByVal n As Integer)
        ' Input without "/MedCite>" is ignored, leaving the list text and sDB unchanged.
        If Regex.IsMatch(sRef, "/MedCite>") Then
            Dim sAu1 As String = Regex.Match(sRef, "<AU1>(.*)</AU1>").Groups(1).Value
            Dim sYr As String = Regex.Match(sRef, "<YR>(.*)</YR>").Groups(1).Value
            Dim sTi As String = Regex.Match(sRef, "<TI>(.*)</TI>").Groups(1).Value
            Dim sT As String = "[" & sYr & " " & sAu1 & "] " & sTi
            Dim dDoc As Word.Document
            bInternalChange = False
            dDoc = Globals.ThisAddIn.Application.ActiveDocument
            Dim sPath As String = dDoc.Path
            Dim sFilter As String = "" 'Nothing is returned to sFilter otherwise
            If sPath <> "" Then sFilter = sYr & sAu1
            Dim sOldT As String = clbDatabase.GetText(n)
            ' Keeps a sequence prefix from the old text: for "3-[2001 Smith] Old", sSeq is "3", so
            ' the new text becomes "3-[2005 Jones] New".
            Dim sSeq As String = Regex.Match(sOldT, "(\d+|<.*>)-(<|\[)").Groups(1).Value

            sOldT = sT
            If sSeq <> "" Then
                clbDatabase.SetText(n, sSeq & "-" & sOldT)
            Else
                clbDatabase.SetText(n, sOldT)
            End If
            bInternalChange = True
            sDB(n) = sRef
        End If
    End Sub
#End Region
#Region "Manage Page Resize"
    Private Sub CiteManager_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Each size change holds list redraws and restarts the timer, so layout waits until
        ' resizing pauses.
        clbDatabase.bHoldRefresh = True
        tTime = Now()
        TimerCiteManSizeChange.Stop()
        TimerCiteManSizeChange.Start()

    End Sub
    'allows CiteManager redraw to happen smoothly
    Private Sub TimerCiteManSizeChange_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCiteManSizeChange.Tick
        ' Earlier ticks do nothing and the timer keeps running. For example, a 500 by 300 control
        ' gives tbMain 495 by 295 and TreeView1 361 by 285.
        If Now().Subtract(tTime).TotalSeconds > 0.6 Then
            Dim nH As Integer = Me.Height - 75
            Dim nW As Integer = Me.Width - 15
            tbMain.Height = nH + 70
            tbMain.Width = nW + 10
            TreeView1.Height = nH - 64 ' 18 + 46
            TreeView1.Width = nW
            clbDatabase.bHoldRefresh = False
            clbDatabase.Repaint()
            TimerCiteManSizeChange.Stop()
        End If
    End Sub
#End Region


End Class
