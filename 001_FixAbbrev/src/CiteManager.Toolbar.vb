' Holds the toolbar and menu handlers of a Word add-in control that keeps a reference list as
' display items in clbDatabase, with a matching record string in sDB at the same index. List
' import runs on a worker thread: the dialog is built, shown and disposed on the control's thread
' through Invoke, and each chosen reference is handed back through the same route. The document
' fixes rewrite field codes in the active document with TrackRevisions switched off, and a Finally
' block puts the saved setting back. The search box filters by hiding records through
' pHeadingCollapse, with a timer so the filter runs after typing rather than on every key. Any
' code that inserts or removes in clbDatabase.Items must do the same at the same index in sDB, or
' the two lists stop matching.
Option Explicit On

Imports System.Drawing.Drawing2D
Imports Microsoft.Office.Interop.Word
Imports System.Windows.Forms
Imports System.Threading
Imports System
Imports System.Text.RegularExpressions

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Highlights the selected entry, then starts the import thread; a Thread object cannot be
    ''' started again once it has run, so the retry path replaces it with a new one.
    ''' </summary>
    Private Sub ImportListbetaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportListbetaToolStripMenuItem.Click
        'Opens form for user to find PMID or Google and add manualy to database
        Try
            Me.clbDatabase.SetProperty(clbDatabase.SelectedIndex, pHighlight, cHighlight)

            If IsNothing(tImportForm) Then
                tImportForm = New Thread(AddressOf ImportListThread)
                tImportForm.Start()
                Msg.Text = "Import Form Initiated.."

            Else
                ' IsAlive is False once the thread has ended; Start on an ended thread throws
                ' ThreadStateException, which leads into the Catch that builds a new thread.
                If tImportForm.IsAlive = False Then
                    Try
                        tImportForm.Start()  'If it is closed but thread still up
                    Catch ex As Exception
                        Try
                            tImportForm.Abort()
                            tImportForm = New Thread(AddressOf ImportListThread)
                            tImportForm.Start()
                            Msg.Text = "Import Form Initiated.."
                        Catch ex2 As Exception
                            Msg.Text = "some error.. retry"

                        End Try

                    End Try
                Else
                    ' The thread is still alive while its dialog is open, so no second dialog is
                    ' started.
                    Msg.Text = "Already checking"
                End If
            End If

        Catch ex As Exception
            MyLog("Error...ImportListbetaToolStripMenuItem_Click")
        End Try

    End Sub

    Sub ImportListThread()
        'thread that waits for the import form; the form itself is made and shown on the control's
        'thread, as Mono's forms run on one thread

        Try
            ' These delegates are used below to call back onto the control's thread with Invoke.
            ooImportListThreadEnd = New oImportListThreadEnd(AddressOf ImportListThreadEnd)
            ooMyLog = New oMyLog(AddressOf MyLog)

            Dim t As ImportReferenceList = Nothing
            Dim eResult As System.Windows.Forms.DialogResult
            ' Invoke blocks until the lambda returns, and ShowDialog is modal, so t and eResult
            ' are set by the time the next line reads them.
            Me.Invoke(Sub()
                          t = New ImportReferenceList
                          eResult = t.ShowDialog()
                      End Sub)
            If eResult = System.Windows.Forms.DialogResult.OK Then
                ' The tree has two levels, and a child is imported only when both it and its
                ' parent are checked.
                For Each x As TreeNode In t.tvRefs.Nodes
                    If x.Checked Then
                        For Each y As TreeNode In x.Nodes
                            If y.Checked Then
                                ' The index comes from a trailing "(number)" in the node text:
                                ' "Smith 2001 (3)" gives 3, which selects t.sRefs(3) and
                                ' t.sRefsText(3); with no match Groups(1).Value is empty, Val
                                ' returns 0, and the first entry is used.
                                Dim n As Integer = Val(Regex.Match(y.Text, "\((\d+)\)\z").Groups(1).Value)

                                ' Each reference is added on the control's thread with its own
                                ' Invoke, so the list is rebuilt once per imported reference.
                                Me.Invoke(ooImportListThreadEnd, New Object() {t.sRefs(n), t.sRefsText(n)})

                            End If
                        Next

                    End If
                Next


            End If
            ' The form is disposed on the thread that created it.
            Me.Invoke(New MethodInvoker(AddressOf t.Dispose))
        Catch ex As Exception
            Invoke(ooMyLog, New Object() {"Error...ImportListThread"})
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the control's thread; after adding the record it clicks Refresh, so the sorting,
    ''' headings and icons in tsbRefresh_Click are applied again.
    ''' </summary>
    Sub ImportListThreadEnd(ByRef sRef As String, ByRef sRefText As String)
        AddRef2DBList(sRef, 2, sRefText)
        tsbRefresh.PerformClick()

    End Sub

    Private Sub lblDesignCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDesignCitationFormat.Click
        'calls form to design own citation formats
        Try
            ' The design dialog needs a sample record to format: the selected sDB entry, or a
            ' fixed placeholder record when nothing is selected.
            Dim d As New DesignCitationFormat
            If Me.clbDatabase.SelectedIndex > -1 Then
                d.sRef = sDB(Me.clbDatabase.SelectedIndex)
            Else
                d.sRef = "<MedCite><AU1>Doe</AU1><YR>2009</YR><AUS><AU>Firstname, L. N.</AU></AUS><TI>Title testing.</TI><JN>Journal Name</JN><PG>123-4</PG><PMID>12345667</PMID><VO>22</VO><Notes></Notes><Head>Other</Head></MedCite>"
            End If
            ' The format list is copied into the dialog and copied back only on OK, so Cancel
            ' leaves this control's list and selection as they were.
            d.cmbCitationFormat.Items.Clear()
            For Each x In Me.cmbCitationFormat.Items
                d.cmbCitationFormat.Items.Add(x)
            Next
            d.cmbCitationFormat.SelectedIndex = Me.cmbCitationFormat.SelectedIndex
            If d.ShowDialog() = System.Windows.Forms.DialogResult.OK Then   'Calls form with DB's SelectedIndex reference for reference
                Me.cmbCitationFormat.Items.Clear()
                For Each x In d.cmbCitationFormat.Items
                    Me.cmbCitationFormat.Items.Add(x)
                Next
                Me.cmbCitationFormat.SelectedIndex = d.cmbCitationFormat.SelectedIndex
            End If
            d.Dispose()
        Catch ex As Exception
            MyLog("Error...lblDesignCitationFormat_Click")
        End Try
    End Sub

    Private Sub tsbErrorLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbErrorLog.Click
        'Makes log form visible
        Try
            Globals.ThisAddIn.formActivityLog.Show()
        Catch ex As Exception
            Me.MyLog("Error...tsbErrorLog_Click")
        End Try

    End Sub

    Sub MyLog(ByRef sLog As String)
        Globals.ThisAddIn.MyLog = sLog

    End Sub

    ''' <summary>
    ''' RunAllFixes removes repeated references inside fields and then clears comment markers; the
    ''' duplicate-reference pass on the list runs after both.
    ''' </summary>
    Private Sub tsbFixes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFixes.Click
        RunAllFixes(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        Me.RemoveDuplicateReferences2()
    End Sub
    Sub RunAllFixes(ByVal _bTrackRev As Boolean)
        With Globals.ThisAddIn
            Dim wdApp As Microsoft.Office.Interop.Word.Application = .Application
            With wdApp.ActiveDocument
                ' The document's current setting is saved here, so the caller's value is replaced
                ' by it and restored in Finally.
                _bTrackRev = .TrackRevisions
                ' With tracking off, the field-code rewrites are not recorded as tracked changes.
                .TrackRevisions = False
                Try
                    For Each ff As Field In .Fields
                        If Not IsNothing(ff.Code.Text) Then
                            Dim b As Boolean = False
                            Dim s2 As String = ""
                            If Not IsNothing(ff.Code.Text) Then
                                ' The code is split on "<MedCite>", so s(0) holds whatever comes
                                ' before the first record.
                                Dim s() As String = Regex.Split(ff.Code.Text, "<MedCite>")

                                ' A non-empty piece that appears inside a later piece is blanked.
                                ' For example, "X<MedCite>A<MedCite>A" gives {"X","A","A"}; at
                                ' n=2, "A" at m=1 is found in s(2) and blanked, and "X" is not
                                ' found anywhere.
                                For n As Integer = s.Count - 1 To 0 Step -1
                                    For m As Integer = 0 To n - 1
                                        If s(m) <> "" Then
                                            If InStr(s(n), s(m)) <> 0 Then
                                                s(m) = ""
                                                b = True
                                            End If
                                        End If
                                    Next
                                Next
                                If b Then
                                    ' Each kept piece except the last is followed by "<MedCite>",
                                    ' and the last piece is always kept, so the example rebuilds
                                    ' as "X<MedCite>A"; the field is written only when something
                                    ' was blanked.
                                    For m As Integer = 0 To s.Count - 2
                                        If s(m) <> "" Then
                                            s2 = s2 & s(m) & "<MedCite>"
                                        End If

                                    Next
                                    s2 = s2 & s(s.Count - 1) 'add on last reference without <medcite>
                                    ff.Code.Text = s2
                                End If
                            End If
                        End If
                    Next

                Catch ex As Exception
                    Me.MyLog("Error...RunAllFixes_1")
                Finally
                    .TrackRevisions = _bTrackRev
                End Try
            End With
        End With
        ' The comment cleanup runs after the field pass and reads the tracking setting again,
        ' which is already restored by this point.
        Me.FixCommentsInTitle(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
    End Sub

    ''' <summary>
    ''' Works in two passes: first the list items and their sDB records at the same index, then the
    ''' document's field codes.
    ''' </summary>
    Sub FixCommentsInTitle(ByVal _bTrackRev As Boolean)
        With Globals.ThisAddIn
            Dim wdApp As Microsoft.Office.Interop.Word.Application = .Application
            With wdApp.ActiveDocument

                _bTrackRev = .TrackRevisions
                .TrackRevisions = False

                Try
                    'Do a loopk for all items with <comment> in the list and then remove
                    For n As Integer = 0 To Me.clbDatabase.Items.Count - 1
                        ' The detection test accepts any text between the brackets, but the
                        ' removal allows at most six characters on each side of "comment". "[my
                        ' comment]" is removed, while "[a very long comment here]" is found but
                        ' left in place.
                        If Regex.IsMatch(Me.clbDatabase.Items(n), "\[.*comment.*\]", RegexOptions.IgnoreCase) Then
                            Me.clbDatabase.Items(n) = Regex.Replace(Me.clbDatabase.Items(n), "\[.{0,6}comment.{0,6}\]", "", RegexOptions.IgnoreCase)
                            Me.sDB(n) = Regex.Replace(Me.sDB(n), "\[.{0,6}comment.{0,6}\]", "", RegexOptions.IgnoreCase)


                        End If


                    Next

                    For Each ff As Field In .Fields

                        If Not IsNothing(ff.Code.Text) Then
                            Dim sCode As String = ff.Code.Text
                            ' In field codes, only an exact "[comment]" is removed, with case
                            ' ignored.
                            If Regex.IsMatch(sCode, "\[comment\]", RegexOptions.IgnoreCase) Then
                                ff.Code.Text = Regex.Replace(sCode, "\[comment\]", "", RegexOptions.IgnoreCase) 'if 2nd string is <empty> then deletes it returns one blank but alright..
                            End If
                        End If
                    Next

                Catch ex As Exception
                    Me.MyLog("Error...FixCommentsInTitle")

                Finally
                    .TrackRevisions = _bTrackRev
                End Try

            End With
        End With
    End Sub

    Private Sub clbDatabase_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Private Sub AllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllToolStripMenuItem.Click
        'Sets all database cib to blue
        Try
            ' Gives every entry the highlight value cHighlight.
            For n As Integer = 0 To Me.clbDatabase.Items.Count - 1
                Me.clbDatabase.SetProperty(n, pHighlight, cHighlight)
            Next
        Catch ex As Exception
            Me.MyLog("Error...CheckMarksToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub NoneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoneToolStripMenuItem.Click
        'sets all database icons to default 0
        Try
            For n As Integer = 0 To Me.clbDatabase.Items.Count - 1
                ' Only entries currently holding cHighlight are reset to 0; any other highlight
                ' value is left alone.
                If Me.clbDatabase.GetProperty(n, pHighlight) = cHighlight Then
                    Me.clbDatabase.SetProperty(n, pHighlight, 0)
                End If
            Next
        Catch ex As Exception
            Me.MyLog("Error...CheckMarksToolStripMenuItem_Click")
        End Try

    End Sub

    Private Sub lblSavePubmedString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSavePubmedString.Click
        ' The default button changes only the text box; the URL is stored in settings only when it
        ' is saved here.
        My.Settings.PubmedWebString = Me.tbPubmedWebString.Text
    End Sub

    Private Sub lblDefaultPubmedString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDefaultPubmedString.Click
        Me.tbPubmedWebString.Text = "http://www.ncbi.nlm.nih.gov/pubmed/"
    End Sub

    Private Sub lblLoadPubmedWebString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLoadPubmedWebString.Click
        Me.tbPubmedWebString.Text = My.Settings.PubmedWebString
    End Sub

    ''' <summary>
    ''' The search text is split on runs of spaces, and each word is used as a case-insensitive
    ''' regex against the record in sDB. An entry stays visible (pHeadingCollapse 0) only when every
    ''' word matches, so "smith 2009" keeps records that contain both. Empty text splits to {""},
    ''' which matches everything and shows all entries. A word that is not a valid pattern, such as
    ''' "(", throws, and the Catch leaves the entries not yet reached unchanged.
    ''' </summary>
    Sub tbCLBSearch_TextChanged()
        ' Refresh is held and the selection cleared while the entries change, then the selection
        ' is restored and the list is painted once.
        Me.clbDatabase.bHoldRefresh = True
        Dim n2 As Integer = Me.clbDatabase.SelectedIndex
        Me.clbDatabase.SelectedIndex = -1

        Dim s() As String = Regex.Split(Me.tbCLBSearch.Text, " +")
        Dim b As Boolean
        Try
            For n1 As Integer = Me.clbDatabase.Items.Count - 1 To 0 Step -1
                b = True

                For Each s1 As String In s  'Must satisfy all conditions of each words
                    b = Regex.IsMatch(CType(Me.sDB(n1), String), s1, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If b = False Then Exit For

                Next
                If b = True Then
                    Me.clbDatabase.SetProperty(n1, pHeadingCollapse, 0)
                Else
                    Me.clbDatabase.SetProperty(n1, pHeadingCollapse, 1)
                End If
            Next
        Catch ex As Exception
            MyLog("Error...tbCLBSearch_TextChanged")
        End Try
        Me.clbDatabase.SelectedIndex = n2
        Me.clbDatabase.bHoldRefresh = False
        Me.clbDatabase.Repaint()

    End Sub

    Private Sub lblRemoveSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRemoveSearch.Click
        Me.clbDatabase.bHoldRefresh = True
        For n As Integer = Me.clbDatabase.Items.Count - 1 To 0 Step -1

            Me.clbDatabase.SetProperty(n, pHeadingCollapse, 0)
            Me.tbCLBSearch.Text = ""
        Next
        Me.clbDatabase.bHoldRefresh = False
        Me.clbDatabase.Repaint()

    End Sub

    Private Sub tbCLBSearch_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbCLBSearch.KeyPress
        ' A key press only arms the timer, and the filter runs at its next tick; leaving the box
        ' disarms it, so a filter that has not yet run is dropped.
        TimerFilterCLB.Enabled = True

    End Sub

    Private Sub tbCLBSearch_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbCLBSearch.Leave
        TimerFilterCLB.Enabled = False

    End Sub

    Private Sub TimerFilterCLB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerFilterCLB.Tick
        tbCLBSearch_TextChanged()
        ' The timer is disarmed after one run, so each burst of typing filters once.
        TimerFilterCLB.Enabled = False

    End Sub

    Private Sub SingleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SingleToolStripMenuItem.Click
        Me.clbDatabase.Lines = 1
        Me.clbDatabase.Repaint()
    End Sub

    Private Sub DoubleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DoubleToolStripMenuItem.Click
        Me.clbDatabase.Lines = 2
        Me.clbDatabase.Repaint()
    End Sub

    Private Sub VariableToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VariableToolStripMenuItem.Click
        Me.clbDatabase.Lines = 3
        Me.clbDatabase.Repaint()
    End Sub

    ''' <summary>
    ''' Moves highlighted entries to the right-clicked position and places them under the heading
    ''' above it.
    ''' </summary>
    Private Sub MoveSelectedHereToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveSelectedHereToolStripMenuItem.Click
        Try

            Dim s As String = ""

            ' Walks up from the click point to the nearest entry with pNotHeading 0, and its text
            ' becomes the new Head value.
            For n As Integer = Me.nItemRightClick To 0 Step -1
                If Me.clbDatabase.GetProperty(n, pNotHeading) = 0 Then   'Get last preceding heading from point of insertion
                    s = Me.clbDatabase.GetText(n)
                    Exit For
                End If

            Next
            Me.clbDatabase.bHoldRefresh = True
            Dim nChanged As Integer = 0

            For n As Integer = Me.clbDatabase.Items.Count - 1 To 0 Step -1
                If Me.clbDatabase.GetProperty(n, pHighlight) = cHighlight Then
                    ' The range skipped around nItemRightClick grows with nChanged, so entries
                    ' already moved into place are not moved again.
                    If n < Me.nItemRightClick - 1 Or n > Me.nItemRightClick + nChanged Then
                        ' The record's Head is rewritten, and its author, year and title are
                        ' passed on so the references in the document can be updated for index n.
                        Me.sDB(n) = Regex.Replace(Me.sDB(n), "<Head>.*</Head>", "<Head>" & s & "</Head>")
                        Dim sAU1 As String = Regex.Match(Me.sDB(n), "<AU1>(.*)</AU1>").Groups(1).Value
                        Dim sYR As String = Regex.Match(Me.sDB(n), "<YR>(.*)</YR>").Groups(1).Value

                        Dim m As Match = Regex.Match(Me.sDB(n), "<TI>(.*)</TI>")
                        Dim sTI As String = m.Groups(1).Value

                        UpdateReferenceInDocumentAUTIYR(sAU1, sYR, sTI, n, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)

                        Me.clbDatabase.Items.Insert(Me.nItemRightClick, Me.clbDatabase.Items(n))
                        Me.sDB.Insert(Me.nItemRightClick, Me.sDB(n))
                        ' Inserting at nItemRightClick above n pushes the original down to n+1, so
                        ' that index is removed. Setting n to n+1 lets the Step -1 return to n,
                        ' which now holds the entry that was at n-1.
                        If n > Me.nItemRightClick Then  'Means move up and delete lower
                            Me.clbDatabase.Items.RemoveAt(n + 1)
                            Me.sDB.RemoveAt(n + 1)
                            nChanged += 1
                            n = n + 1
                        Else
                            ' When the entry is above the insertion point, the insert does not
                            ' shift it, so it is removed at n and the moved copy ends up just
                            ' above nItemRightClick.
                            Me.clbDatabase.Items.RemoveAt(n)
                            Me.sDB.RemoveAt(n)
                        End If

                    End If


                End If

            Next

        Catch ex As Exception
            Me.MyLog("Error...MoveSelectedHereToolStripMenuItem_Click")
        Finally
            ' The hold on refresh is cleared even when the move fails part way.
            Me.clbDatabase.bHoldRefresh = False

        End Try

    End Sub

    Private Sub tsbRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbRefresh.Click
        ' Re-sorts by the list's SortMethod; a value outside 1 to 4 leaves the order unchanged
        ' before headings and icons are applied again.
        Select Case Me.clbDatabase.SortMethod
            Case 1
                Sort1Index()
            Case 2
                Sort2Author()
            Case 3
                Sort3YearDown()
            Case 4
                Sort4YearUp()

        End Select

        If clbDatabase.HeadingsOn Then
            HeadingsOn()
        End If

        If clbDatabase.IconsOn Then
            IconsOn(1)
        End If

    End Sub

    Private Sub TimerPubmed3perS_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPubmed3perS.Tick
        ' Sets the flag that reads as permission for the next PubMed request.
        Me.bPubmedGreen = True

    End Sub

    Sub LoopTillPubmedGreen()
        If Me.TimerPubmed3perS.Enabled Then

            ' Sleeps in 100 ms steps until 340 ms have passed since timeLastPubmedCall; if the
            ' last call was 150 ms ago, two sleeps bring it to about 350 ms. This blocks the
            ' calling thread and does not update timeLastPubmedCall, so callers must set it
            ' themselves.
            While Now.Subtract(Me.timeLastPubmedCall).TotalMilliseconds < 340
                Thread.Sleep(100)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Delegate types for calls marshalled with Invoke; oImportListThreadEnd and oMyLog match
    ''' ImportListThreadEnd and MyLog.
    ''' </summary>
    Public Delegate Sub CheckFiles(ByVal nIndex As Integer)
    Public Delegate Sub oCLBDatabaseSetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal nVal As Integer, ByRef CLB As CustomCheckedListBox)
    Public Delegate Sub oCLBSetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal bVal As Byte)
    Public Delegate Sub oCompleteCheckingFreePDF()
    Public Delegate Sub oCompleteCheckingUpdate()
    Public Delegate Sub oImportListThreadEnd(ByRef sRef As String, ByRef sRefText As String)
    Public Delegate Sub oMyLog(ByRef sRef As String)
End Class
