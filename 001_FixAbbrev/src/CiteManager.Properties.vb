' Supports a citation list control with selection export, reference editing and resize handling.
' Setting sRef raises sRefChanged, whose handler passes the text to ModifyCurrentRef for the
' selected item. ModifyCurrentRef rewrites that item's display text and its tagged record in sDB,
' the store indexed in step with clbDatabase. sSelectedList reads the highlighted items through
' Get4PtData. Size changes hold list refreshes until a timer finds the size stable and relayouts.
Imports Microsoft.Office.Interop
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    Public WriteOnly Property sRef() As String
        Set(ByVal Value As String)
            ' Nothing is stored, and the event handler does all the work.
            RaiseEvent sRefChanged(Value, New System.EventArgs)
        End Set
    End Property
    Public WriteOnly Property sMyLog() As String
        Set(ByVal Value As String)
            ooMyLog = AddressOf MyLog
            ' Invoke runs MyLog on the control's UI thread, so this setter can be used from other
            ' threads.
            Me.Invoke(ooMyLog, Value)
        End Set
    End Property

    Public ReadOnly Property sSelectedList() As String
        Get
            Dim sList As String = ""
            For j As Integer = 0 To clbDatabase.Items.Count - 1
                ' Only items whose pHighlight property equals cHighlight count; they are joined
                ' with "|", and the result is empty when none match.
                If clbDatabase.GetProperty(j, pHighlight) = cHighlight Then
                    If sList = "" Then
                        sList = Get4PtData(j)
                    Else
                        sList = sList & "|" & Get4PtData(j)
                    End If
                End If
            Next j
            Return sList
        End Get
    End Property

    Public Function Get4PtData(ByVal nIndex As Integer) As String
        Dim sRef As String = ""
        ' The year is captured once because it is used twice: in the YR tag and in the display
        ' text.
        Dim sYr As String = Regex.Match(CStr(sDB(nIndex)), "<YR>(.*)</YR>").Groups(1).Value
        sRef = Regex.Match(CStr(sDB(nIndex)), "(<JN>.*</JN>)").Groups(1).Value
        sRef = sRef & "<YR>" & sYr & "</YR>"
        sRef = sRef & Regex.Match(CStr(sDB(nIndex)), "(<VO>.*</VO>)").Groups(1).Value
        sRef = sRef & Regex.Match(CStr(sDB(nIndex)), "(<PG>.*</PG>)").Groups(1).Value
        ' The T element reads "[year author] title", for example YR 1999, AU1 Smith and TI Foo
        ' give "<T>[1999 Smith] Foo</T>".
        sRef = sRef & "<T>[" & sYr & " " & Regex.Match(CStr(sDB(nIndex)), "<AU1>(.*)</AU1>").Groups(1).Value & "] " & Regex.Match(CStr(sDB(nIndex)), "<TI>(.*)</TI>").Groups(1).Value & "</T>"
        Return sRef
    End Function

    Private Sub sRef_changed(ByVal sRef As String, ByVal e As EventArgs) Handles Me.sRefChanged
        Dim nIndex As Integer = clbDatabase.SelectedIndex
        ' -1 means no selection, so the incoming reference is dropped.
        If nIndex > -1 Then
            ModifyCurrentRef(sRef, nIndex)
        End If
    End Sub

    Public Sub ModifyCurrentRef(ByRef sRef As String, ByVal n As Integer)
        ' Text without "/MedCite>" is ignored entirely.
        If Regex.IsMatch(sRef, "/MedCite>") Then
            Dim sAu As String = Regex.Match(sRef, "<AU1>(.*)</AU1>").Groups(1).Value
            Dim sYear As String = Regex.Match(sRef, "<YR>(.*)</YR>").Groups(1).Value
            Dim sTitle As String = Regex.Match(sRef, "<TI>(.*)</TI>").Groups(1).Value
            Dim sTag As String = "[" & sYear & " " & sAu & "] " & sTitle
            Dim sPath As String = "", sDocNum As String = ""
            ' bInternalChange stays False while SetText runs and is set back to True afterward.
            bInternalChange = False
            Dim oDoc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
            sPath = oDoc.Path
            If sPath <> "" Then
                sDocNum = sYear & sAu
            End If
            Dim sCurItemText As String = clbDatabase.GetText(n)
            ' This keeps a leading prefix: "12-[1999 Smith] Old" yields "12", so the new text
            ' becomes "12-[2001 Jones] New".
            Dim sStartNum As String = Regex.Match(sCurItemText, "(\d+|<.*>)-(<|\[)").Groups(1).Value
            sCurItemText = sTag
            If sStartNum <> "" Then
                Dim sNewItemText As String = sStartNum & "-" & sCurItemText
                clbDatabase.SetText(n, sNewItemText)
            Else
                clbDatabase.SetText(n, sCurItemText)
            End If
            bInternalChange = True
            ' The record is replaced only after the list text, at the same index n.
            sDB(n) = sRef
        End If
    End Sub

    Private Sub CiteManager_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Each size change restarts the timer and records its time, holding list repaints
        ' meanwhile.
        clbDatabase.bHoldRefresh = True
        tTime = Now
        TimerCiteManSizeChange.Stop()
        TimerCiteManSizeChange.Start()
    End Sub

    Private Sub TimerCiteManSizeChange_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCiteManSizeChange.Tick
        ' Layout runs only after more than 0.6 seconds with no further size changes; the timer
        ' then stops and repainting resumes.
        If Now.Subtract(tTime).TotalSeconds > 0.6 Then
            Dim nNewHeight As Integer = Me.Height - 75
            Dim nNewWidth As Integer = Me.Width - 15
            tbMain.Height = nNewHeight + 70
            tbMain.Width = nNewWidth + 10
            TreeView1.Height = nNewHeight - 64
            TreeView1.Width = nNewWidth
            clbDatabase.bHoldRefresh = False
            clbDatabase.Repaint()
            TimerCiteManSizeChange.Stop()
        End If
    End Sub

End Class
