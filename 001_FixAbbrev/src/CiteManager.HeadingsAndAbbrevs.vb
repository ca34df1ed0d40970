' Runs the reference side panel of a Word add-in. The left checklist clbDatabase shows headings
' and references, and sDB is a list of tagged reference strings that must stay index-aligned with
' it; the handlers move entries between headings, rename headings in both sDB and the document's
' field codes, and expand abbreviations. The right-hand handlers switch the highlight colour,
' apply find:replace pairs from a text file, show a tree of files under the document's folder,
' open files, and edit citation formats stored in My.Settings. Replace is the shared
' find-and-replace routine used by the abbreviation and journal-name fixes. The
' cancelExpandCollapse flag carries state from MouseDown to BeforeExpand and BeforeCollapse, and
' nSelectedIndex carries state from the format selection to the format save.
Option Explicit On

Imports Microsoft.Office.Tools.Word
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.IO
Imports System.Collections.Generic

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region "L Checklist handlers"

    ''' <summary>
    ''' Relies on itemFromIndex and itemToIndex already holding the source row and the drop row when
    ''' the drop arrives. First the moved reference is retagged with the heading it will fall under,
    ''' then the display list and sDB are reordered in step.
    ''' </summary>
    Private Sub clbDatabase_DragDrop(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles clbDatabase.DragDrop
        Try
            ' The return value of the GetData method must be cast to
            ' the type of the data that is contained within the 
            ' DataObject. In this case, the data is a String so the
            ' return value is cast to a String.

            Dim sabstract As String, ListIt As Integer

            ' Stays empty if no heading row lies above the drop point, and in that case the sDB
            ' entry is neither retagged nor updated in the document.
            Dim sHeading As String = ""
            ' For a drop at row 5 the search checks rows 4, 3, 2 and so on; a drop at row 0 skips
            ' the loop entirely.
            ListIt = itemToIndex - 1
            ' Walks back from the row above the drop point, where the entry will stand, to the
            ' nearest row whose property 1 is 0, which marks a heading row. The moved entry is
            ' retagged with that heading before the list is reordered.
            While ListIt >= 0
                If clbDatabase.GetProperty(ListIt, pNotHeading) = 0 Then
                    sHeading = clbDatabase.GetText(ListIt)
                    ' The greedy pattern spans from the first <Head> to the last </Head>, so
                    ' "<Head>Old</Head>" becomes "<Head>Methods</Head>" when the heading row reads
                    ' Methods.
                    sDB(itemFromIndex) = Regex.Replace(CType(sDB(itemFromIndex), String), _
                    "<Head>.*</Head>", "<Head>" + sHeading + "</Head>")
                    ' Author, title and year are pulled from the retagged entry so the matching
                    ' citations in the document can be found and updated; a missing tag yields an
                    ' empty string.
                    Dim sAufull As String = Regex.Match(CType(sDB(itemFromIndex), String), _
                                                    "<AU1>(.*)</AU1>").Groups(1).Value

                    Dim sTI As String = Regex.Match(CType(sDB(itemFromIndex), String), _
                                                   "<TI>(.*)</TI>").Groups(1).Value

                    Dim sYR As String = Regex.Match(CType(sDB(itemFromIndex), String), _
                                                    "<YR>(.*)</YR>").Groups(1).Value

                    UpdateReferenceInDocumentAUTIYR( _
                          sAufull, sYR, sTI, itemFromIndex, Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)

                    Exit While
                End If
                ListIt -= 1
            End While

            ' The dragged display text becomes the new checklist row at the drop index.
            sabstract = e.Data.GetData(GetType(String)).ToString
            bInternalChange = False
            clbDatabase.Items.Insert(itemToIndex, sabstract)

            ' sDB gets the same insertion as the checklist so both lists keep matching indices.
            sDB.Insert(itemToIndex, sDB(itemFromIndex))
            clbDatabase.SelectedIndex = itemToIndex
            ' The insert shifts the original row only when it lay at or after the drop index.
            ' Moving row 2 to 5 inserts at 5 and removes row 2, so the entry ends at 4; moving row
            ' 5 to 2 inserts at 2, pushing the original to 6, which is then removed.
            If itemToIndex > itemFromIndex Then
                clbDatabase.Items.RemoveAt(itemFromIndex)
                sDB.RemoveAt(itemFromIndex)
            Else
                clbDatabase.Items.RemoveAt(itemFromIndex + 1)
                sDB.RemoveAt(itemFromIndex + 1)
            End If
            bInternalChange = True
        Catch ex As Exception
            MyLog("Error...clbDatabase_DragDrop")
        End Try


    End Sub

    Private Sub tbEditHeading_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbEditHeading.TextChanged
        Try
            ' Yellow means the box matches the selected heading row (stored as "<H>" plus text);
            ' orange marks an edit not yet applied, which lblHeadingUpdate_Click turns back to
            ' yellow.
            If clbDatabase.GetText(clbDatabase.SelectedIndex) = "<H>" & tbEditHeading.Text Then
                lblHeadingUpdate.BackColor = Color.LightYellow
            Else
                lblHeadingUpdate.BackColor = Color.Orange
            End If
        Catch ex As Exception
            MyLog("Error...tbEditHeading_TextChanged")
        End Try
    End Sub

    Private Sub lblHeadingUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHeadingUpdate.Click
        'selected member in the checklist clbDatabase
        'Text(selected) has <heading><head>text</head> format.
        'selected member contains
        '<Isheading>1</Isheading>
        'Update the database references with new heading
        'Then update the in-document field codes with the new heading

        Dim ListCnt As Integer
        Dim iChanges As Integer
        Dim oField As [Field]
        Dim doc As Document = Globals.ThisAddIn.Application.ActiveDocument
        Dim bOldTrackingChgs As Boolean
        bOldTrackingChgs = False

        ' Revision tracking is switched off so that the rewritten field codes are not recorded as
        ' tracked changes; the Finally block restores it, including after the early Exit Sub.
        bOldTrackingChgs = doc.TrackRevisions
        doc.TrackRevisions = False

        Try

            ListCnt = clbDatabase.SelectedIndex
            Dim sOldHeading As String = clbDatabase.GetText(clbDatabase.SelectedIndex)
            'sOldHeading has <H>text</H> format
            If IsNothing(sOldHeading) Then
                sOldHeading = ""
            End If

            If tbEditHeading.Text = "" Then
                Exit Sub
            End If
            ' Walks the rows below the selected heading until the next row whose pNotHeading
            ' property is 0. With headings at rows 3 and 7, the sDB entries for rows 4 to 6
            ' receive the new heading.
            For iChanges = ListCnt + 1 To clbDatabase.Items.Count - 1
                If clbDatabase.GetProperty(iChanges, pNotHeading) = 0 Then
                    Exit For
                    'end reached
                End If
                'member in sDB is not in checklist at index = nListCnt - 1
                sDB.Item(iChanges) = Regex.Replace(CType(sDB.Item(iChanges), String), _
                "<Head>.*</Head>", "<Head>" & tbEditHeading.Text & "</Head>")
            Next
            ' The checklist row is updated only after its references are retagged, so the old
            ' heading text in sOldHeading is still available for the field-code search below.
            clbDatabase.SetText(ListCnt, tbEditHeading.Text)
            'Update the field codes in the active document 

            If doc.Fields.Count Then
                For Each oField In doc.Fields
                    With oField
                        If Not IsNothing(.Code.Text) Then
                            ' Regex.Escape makes characters such as parentheses or dots in the old
                            ' heading match literally.
                            .Code.Text = Regex.Replace(.Code.Text, "<Head>" & Regex.Escape(sOldHeading) & "</Head>", _
                              "<Head>" & tbEditHeading.Text & "</Head>")
                            ' Field codes with an empty <Head></Head> belong to the "Unclassified" group,
                            ' so renaming "Unclassified" also fills in those empty tags.
                            If sOldHeading = "Unclassified" Then
                                .Code.Text = Regex.Replace(.Code.Text, "<Head></Head>", _
                                  "<Head>" & tbEditHeading.Text & "</Head>")
                            End If
                        End If
                    End With
                Next
            End If

            lblHeadingUpdate.BackColor = Color.LightYellow
        Catch ex As Exception
            MyLog("Error...lblHeadingUpdate_Click")
        Finally
            doc.TrackRevisions = bOldTrackingChgs
        End Try

    End Sub

    Private Sub btnFixOneAbbrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFixOneAbbrev.Click
        Try

            Dim Lpos As Integer
            Dim Rpos As Integer
            Dim Abbrev As String
            Dim Match As String
            Dim Text As String
            Dim iControl As Integer
            Dim app As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
            Dim doc As Microsoft.Office.Interop.Word.Document = app.ActiveDocument
            If IsNothing(doc) Then Exit Sub
            ' The selection is expected to look like "magnetic resonance imaging (MRI)".
            Text = app.Selection.Text

            ' InStr is 1-based and returns 0 when the character is absent, which the check below
            ' catches.
            Lpos = InStr(Text, "(")
            Rpos = InStr(Text, ")")

            If Lpos < 1 Or Rpos < 1 Then
                MsgBox("Selection should have 'Text (Abbr)' format")
                Exit Sub
            End If
            'extract the abbreviation and the text from the selection
            Abbrev = Mid(Text, Lpos + 1, (Rpos - Lpos - 1))
            Match = Mid(Text, 1, Lpos - 1)

            Match = LTrim(RTrim(Match))
            ' Collapses every "long form (Abbr)" spelling with 0 to 3 spaces before the
            ' parenthesis down to the bare abbreviation (2 means replace all).
            For iControl = 0 To 3
                Text = Match & Space(iControl) & "(" & Abbrev & ")"
                Replace(Text, Abbrev, 2, app)
            Next iControl
            ' The remaining bare long forms also become the abbreviation, so the text now uses
            ' only the abbreviation.
            Replace(Match, Abbrev, 2, app)
            ' A single case-sensitive replacement from the start of the document restores "long
            ' form (Abbr)" at the first occurrence, so the abbreviation is defined where it is
            ' first used.
            Replace(Abbrev, Match & Space(1) & "(" & Abbrev & ")", 1, app, True)
        Catch ex As Exception
            MyLog("Error...btnFixOneAbbrev_Click")
        End Try
    End Sub

    ''' <summary>
    ''' nTimes goes to the Replace argument of Find.Execute, so 1 replaces one occurrence
    ''' (wdReplaceOne) and 2 replaces all (wdReplaceAll).
    ''' </summary>
    Public Sub Replace(ByVal sFind As String, ByVal sReplace As String, ByVal nTimes As Integer, ByRef app As Word.Application, Optional ByVal bCase As Boolean = False, Optional ByVal bWholeWord As Boolean = False)
        Try
            'Go to beginning of document
            app.Selection.HomeKey(Word.WdUnits.wdStory)

            ' Clears format criteria left over from earlier searches so that only the text is
            ' matched.
            app.Selection.Find.ClearFormatting()
            With app.Selection.Find
                .Text = sFind
                .Replacement.Text = sReplace
                .Forward = True
                .Wrap = WdFindWrap.wdFindContinue
                .Format = False
                .MatchCase = bCase
                .MatchWholeWord = bWholeWord
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
            End With
            ' The eleventh positional argument of Find.Execute is Replace; the preceding arguments
            ' are left empty so the Find properties set above apply.
            app.Selection.Find.Execute(, , , , , , , , , , CType(Int(nTimes), Object))

        Catch ex As Exception
            MyLog("Error...Replace")
        End Try
    End Sub

#End Region

#Region "R Checklist handlers"

    Private Sub tglColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tglColor.Click
        Try
            ' Toggles between yellow and bright green; any other current value becomes yellow.
            If clrHighlight = Microsoft.Office.Interop.Word.WdColorIndex.wdYellow Then
                clrHighlight = Microsoft.Office.Interop.Word.WdColorIndex.wdBrightGreen
                tglColor.Text = "Green"
            Else
                clrHighlight = Microsoft.Office.Interop.Word.WdColorIndex.wdYellow
                tglColor.Text = "Yellow"
            End If
        Catch ex As Exception
            MyLog("Error...tglColor_Click")
        End Try
    End Sub

    Private Sub tsbFixJournaNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFixJournaNames.Click
        Try
            Dim app As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
            Dim doc As Microsoft.Office.Interop.Word.Document = app.ActiveDocument
            If IsNothing(doc) Then Exit Sub
            Dim Mess As String
            ' The fixes file path persists in user settings; when it does not exist, the user may
            ' pick an existing file, and the choice is saved.
            Dim sFileName As String = My.Settings.FixesFile
            If Not IO.File.Exists(sFileName) Then
                Mess = CStr(MsgBox("No Fixes File Linked." & vbCrLf & _
                             "Click 'Yes' to identify one or" & vbCrLf & _
                              "'No' to create one ('List Fixes' button)", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "???"))
                If Mess = vbNo Then Exit Sub
                Dim op As New System.Windows.Forms.OpenFileDialog
                op.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                op.InitialDirectory = "c:\"
                If op.ShowDialog() = DialogResult.OK Then
                    My.Settings.FixesFile = op.FileName
                    My.Settings.Save()
                    sFileName = op.FileName
                Else
                    Exit Sub
                End If
            End If
            ' Each line has the form "find:replace" split at the first colon, so any further
            ' colons stay in the replacement; lines without a colon are skipped.
            Using sReader As New StreamReader(sFileName)
                Dim sIn As String = sReader.ReadLine
                Dim sFind, sReplace As String
                Dim nPos As Integer
                While Not IsNothing(sIn)
                    nPos = InStr(sIn, ":")
                    If nPos > 0 Then
                        sFind = (Mid(sIn, 1, nPos - 1))
                        ' Using Len(sIn) as the length simply takes the rest of the line after the
                        ' colon.
                        sReplace = Mid(sIn, nPos + 1, Len(sIn))
                        ' Each pair is replaced everywhere in the document, with case and
                        ' whole-word matching on.
                        Replace(sFind, sReplace, 2, app, True, True)

                    End If
                    sIn = sReader.ReadLine
                End While
            End Using

        Catch ex As Exception
            MyLog("Error...tsbFixJournaNames_Click")
        End Try
    End Sub

    Private Sub tsbListJournalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbListJournalNames.Click
        Try
            Dim app As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
            Dim doc As Microsoft.Office.Interop.Word.Document = app.ActiveDocument
            If IsNothing(doc) Then Exit Sub
            Dim sFileName As String = My.Settings.FixesFile
            ' When no fixes file is linked, a save dialog chooses its path; the file itself is not
            ' created here, and only the path is stored before Notepad opens it.
            If Not IO.File.Exists(sFileName) Then
                Dim op As New System.Windows.Forms.SaveFileDialog
                op.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                op.InitialDirectory = "c:\"
                If op.ShowDialog() = DialogResult.OK Then
                    My.Settings.FixesFile = op.FileName
                    My.Settings.Save()
                    sFileName = op.FileName
                Else
                    Exit Sub
                End If
            End If
            Shell("notepad.exe """ & sFileName & """", AppWinStyle.MinimizedFocus)

        Catch ex As Exception
            MyLog("Error...tsbListJournalNames_Click")
        End Try
    End Sub

    Private Sub lblCopyPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCopyPath.Click
        Try
            System.Windows.Forms.Clipboard.SetText(GetTreeItemPath)
        Catch ex As Exception
            MyLog("Error...lblCopyPath_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the full file path of the selected tree node, or an empty string when the lookup
    ''' throws, for example when nothing is selected.
    ''' </summary>
    Function GetTreeItemPath() As String
        Try
            Dim sFileName As String
            Dim nodeExpanded As TreeNode
            nodeExpanded = TreeView1.SelectedNode
            sFileName = nodeExpanded.Text
            AddParent(nodeExpanded, sFileName)
            Return sFileName
        Catch ex As Exception
            MyLog("Error...GetTreeItemPath")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Prefixes each ancestor's text with a backslash, recursing up to the root. For root
    ''' "(Root)C:\Papers", child "Figs" and leaf "a.png", the string grows to
    ''' "(Root)C:\Papers\Figs\a.png", and the root step strips the leading "(Root)" tag, leaving
    ''' "C:\Papers\Figs\a.png".
    ''' </summary>
    Sub AddParent(ByVal oNode As TreeNode, ByRef sFileName As String)
        Try
            If oNode.Level = 0 Then
                'root
                sFileName = Regex.Replace(sFileName, "^\(.*?\)", "")
                Exit Sub
            Else
                oNode = oNode.Parent
                sFileName = oNode.Text & "\" & sFileName
                AddParent(oNode, sFileName)
            End If

        Catch ex As Exception
            MyLog("Error...AddParent")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from the active document's folder, hiding files whose base name matches a
    ''' bracketed name in the checklist.
    ''' </summary>
    Private Sub lblResourcesList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblResourcesList.Click

        Try
            Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
            Dim i As Integer
            Dim nCount As Integer

            Dim sName As String
            Dim sNames() As String
            Dim DocPath As String = doc.Path
            If DocPath = "" Then
                MsgBox("Please save the file first")
                Exit Sub
            End If
            Dim RootDir As System.IO.DirectoryInfo
            Dim NodeNew As TreeNode
            TreeView1.Nodes.Clear()
            RootDir = New DirectoryInfo(DocPath)
            NodeNew = TreeView1.Nodes.Add("(Root)" & DocPath)
            ' Holds up to 1000 names; filling starts at index 1 and index 0 stays unused, which
            ' matches the 1-based loop in AddSubDir.
            ReDim sNames(999)
            nCount = 0
            For i = 0 To clbDatabase.Items.Count - 1
                ' Takes the text inside the first square brackets of each row, so "[Smith 2009]"
                ' becomes "Smith2009" once the spaces are removed.
                sName = Regex.Match(clbDatabase.GetText(i), "\[(.*?)\]").Groups(1).Value
                sName = Regex.Replace(sName, " *", "") 'remove any spaces

                If sName <> "" Then
                    nCount += 1
                    sNames(nCount) = sName

                End If
            Next
            AddSubDir(RootDir, NodeNew, nCount, sNames)
        Catch ex As Exception
            MyLog("Error...lblResourcesList_Click")
        End Try
    End Sub

    ''' <summary>
    ''' For each subfolder, adds a node, recurses into it first, then adds that subfolder's files,
    ''' so nested folders appear before the files beside them. Files lying directly in the starting
    ''' folder are not added.
    ''' </summary>
    Private Sub AddSubDir(ByVal oDir As System.IO.DirectoryInfo, ByVal oNode As TreeNode, ByVal nNamesCount As Integer, ByRef sNames() As String)
        Dim bFound As Boolean
        Try
            Dim NewNode As TreeNode
            Dim RootFiles() As FileInfo
            Dim DirectoryList() As DirectoryInfo
            Dim i As Integer
            Dim Fi As System.IO.FileInfo
            Dim j As Integer

            DirectoryList = oDir.GetDirectories()
            For i = 0 To DirectoryList.Length - 1
                NewNode = oNode.Nodes.Add(DirectoryList(i).Name)
                AddSubDir(DirectoryList(i), NewNode, nNamesCount, sNames)
                RootFiles = DirectoryList(i).GetFiles("*.*")
                For Each Fi In RootFiles
                    bFound = False
                    For j = 1 To nNamesCount
                        ' The greedy pattern takes everything before the last dot, so
                        ' "Smith2009.pdf" gives "Smith2009" and is hidden, and "a.b.pdf" gives
                        ' "a.b"; a name without a dot gives an empty string.
                        If Regex.Match(Fi.Name, "(.*)\.").Groups(1).Value = sNames(j) Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = False Then
                        NewNode.Nodes.Add(Fi.Name)
                    End If
                Next
                ' Expands the parent so each newly added subfolder node is visible.
                oNode.Expand()
            Next
        Catch ex As Exception
            MyLog("Error...AddSubDir")
        End Try
    End Sub

    Private Sub TreeView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick
        Try
            ' Opens the node's path with the program Windows associates with it.
            Process.Start(GetTreeItemPath)
        Catch ex As Exception
            MyLog("Error..treeView1_MouseDown.")
        End Try
    End Sub

    Private Sub treeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        Try
            ' A double-click sets the flag so that the expand or collapse it triggers is cancelled
            ' instead of toggling the node.
            Me.cancelExpandCollapse = e.Clicks > 1
        Catch ex As Exception
            MyLog("Error...treeView1_MouseDown")
        End Try
    End Sub


    Private Sub treeView1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        Try
            ' Cancels only the single expand that follows a double-click, then clears the flag so
            ' later clicks work normally.
            e.Cancel = Me.cancelExpandCollapse
            Me.cancelExpandCollapse = False
        Catch ex As Exception
            MyLog("Error...treeView1_BeforeExpand")
        End Try

    End Sub

    Private Sub TreeView1_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeCollapse
        Try
            ' Mirrors the BeforeExpand logic for collapsing.
            e.Cancel = Me.cancelExpandCollapse
            Me.cancelExpandCollapse = False
        Catch ex As Exception
            MyLog("Error...TreeView1_BeforeCollapse")
        End Try
    End Sub

    Private Sub lbResources_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbResources.DoubleClick
        Try
            Dim sFileName As String
            Dim DocPath As String = Globals.ThisAddIn.Application.ActiveDocument.Path
            If DocPath = "" Then
                MsgBox("Please save the file first")
                Exit Sub
            End If
            'item  is a folder name or a file name in <> format
            If Not IsNothing(lbResources.SelectedItem) Then
                sFileName = CStr(lbResources.SelectedItem)
                ' Items come in three forms: a string containing a colon is opened as a full path,
                ' a "<H>" item is resolved under the document folder, and "folder\name" opens the
                ' first file in that subfolder whose name starts with name followed by a dot.
                Dim nPos As Integer = InStr(sFileName, ":")
                If nPos Then
                    '<H>text: using clbInbuilt
                    'path and selected in lbResources
                    Process.Start(sFileName)
                Else
                    If Regex.IsMatch(sFileName, "<H>") Then
                        sFileName = DocPath + "\" + Regex.Replace(sFileName, "<H>", "")
                        Process.Start(sFileName)
                    Else
                        'subfolder name
                        DocPath = DocPath + "\" & Regex.Match(sFileName, "(.*)\\").Groups(1).Value & "\" 'possible subfolder name - has form (xxx)2009
                        sFileName = Regex.Match(sFileName, "\\(.*)").Groups(1).Value 'possible filename text without extension
                        Dim dirInfo As New System.IO.DirectoryInfo(DocPath)
                        Dim files As System.IO.FileInfo() = dirInfo.GetFiles(sFileName + ".*")
                        If files.Count > 0 Then
                            Process.Start(files(0).FullName) 'use the first file that starts with
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MyLog("Error...lbResources_DoubleClick")
        End Try
    End Sub

    Private Sub cmbCitationFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCitationFormat.SelectedIndexChanged
        Try
            ' Skipped while the save handler renames a combo item, so the rename neither reloads
            ' the text box nor moves nSelectedIndex.
            If Not Me.bInternalCitationFormatChange Then
                Dim sCitFormats As String = My.Settings.CitationFormat.ToString
                'format is type1{}{}{}{}/type2{}{}{}{}...
                Dim sTypes As String() = Regex.Split(sCitFormats, "/")
                For Each sType As String In sTypes
                    ' The lazy match takes the type name before the first brace, so
                    ' "APA{au}{ti}{yr}{pt}" gives "APA".
                    Dim sTypeName As String = Regex.Match(sType, "(.*?){").Groups(1).Value
                    If sTypeName = cmbCitationFormat.Text Then
                        'show in the text box the formats oF the selected type
                        sType = Regex.Match(sType, ".*?{(.*)}").Groups(1).Value
                        sType = Regex.Replace(sType, "{", "")
                        tbCitationFormat.Lines = Regex.Split(sType, "}")
                        Exit For
                    End If
                Next
                ' Remembers the index from user selections so the save handler can locate the
                ' entry by its old name after the user edits the combo text.
                Me.nSelectedIndex = cmbCitationFormat.SelectedIndex
            End If
        Catch ex As Exception
            MyLog("Error...cmbCitationFormat_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Appends an entry with four empty slots to the in-memory setting and selects it, which fills
    ''' the text box with empty lines; only lblSaveCitationFormats_Click calls My.Settings.Save.
    ''' </summary>
    Private Sub lblEditCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim sOldValue As String = My.Settings.CitationFormat.ToString

            My.Settings.CitationFormat = sOldValue + "/New Entry{}{}{}{}"
            Me.cmbCitationFormat.Items.Add("New Entry")
            Me.cmbCitationFormat.SelectedIndex = Me.cmbCitationFormat.Items.Count - 1
        Catch ex As Exception
            MyLog("Error...lblEditCitationFormat_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole "/"-separated setting, swapping only the entry whose name equals the
    ''' combo item at nSelectedIndex and copying the others unchanged.
    ''' </summary>
    Private Sub lblSaveCitationFormats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim sNewValue As String = ""
            'Value contains the old value. Get each type then prepare the new value
            Dim sCitTypes As String() = Regex.Split(My.Settings.CitationFormat.ToString(), "/")
            Dim TypeName As String
            Dim nCount As Integer
            Dim nEntries As Integer

            For Each sParts As String In sCitTypes
                TypeName = Regex.Match(sParts, "(.*?){").Groups(1).Value
                If TypeName = cmbCitationFormat.Items(Me.nSelectedIndex) Then

                    TypeName = Me.cmbCitationFormat.Text
                    Me.bInternalCitationFormatChange = True
                    Me.cmbCitationFormat.Items(Me.nSelectedIndex) = Me.cmbCitationFormat.Text
                    Me.bInternalCitationFormatChange = False
                    'format is Name{author}{title}{year}{part}
                    'take at most 4 items in {}s
                    'find number of entries
                    nEntries = Me.tbCitationFormat.Lines.Count - 1
                    If nEntries > 3 Then
                        nEntries = 3
                    End If
                    If nEntries < 0 Then
                        TypeName += "{}"
                    Else
                        For nCount = 0 To nEntries
                            TypeName += "{" + Me.tbCitationFormat.Lines(nCount) + "}"
                        Next
                    End If
                    ' The first piece is added without a leading "/", so the rebuilt string keeps
                    ' the "type1{..}/type2{..}" layout that the parsing above expects.
                    If sNewValue = "" Then 'initial
                        sNewValue = TypeName
                    Else
                        sNewValue += "/" + TypeName
                    End If
                Else
                    If sNewValue = "" Then 'initial
                        sNewValue = sParts
                    Else
                        sNewValue += "/" + sParts
                    End If
                End If
            Next
            My.Settings.CitationFormat = sNewValue
            My.Settings.Save()
        Catch ex As Exception
            MyLog("Error...lblSaveCitationFormats_Click")
        End Try
    End Sub

#End Region


End Class
