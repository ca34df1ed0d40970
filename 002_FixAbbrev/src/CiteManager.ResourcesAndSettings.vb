' Lists the files in the folders under the active Word document's folder and opens chosen
' resources. It also keeps citation and import formats in My.Settings and copies them to and from
' text files or an edit dialog. Keys come from the first bracketed text of each clbDatabase item;
' they hide matching files in the tree and name the reference files copied into a Ref folder
' beside the document. Both formats are stored as entries joined by "/", each a name followed by
' brace groups. On file or in the dialog, each entry takes one line under a CitationFormat or
' ImportFormat header, and a blank line closes each section. The handlers share the flags
' bInternalCitationFormatChange and cancelExpandCollapse and the index nSelectedIndex, so that
' code-driven changes and double-clicks don't cause unwanted reactions.
Imports Microsoft.Office.Interop

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rebuilds the tree from the saved document's folder. Files whose base name equals a database
    ''' key are left out, so the tree shows only resources that no entry claims.
    ''' </summary>
    Private Sub lblResourcesList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblResourcesList.Click
        Try
            Dim oDoc As Word.Document
            oDoc = Globals.ThisAddIn.Application.ActiveDocument
            Dim sPath As String
            sPath = oDoc.Path
            ' An unsaved document has an empty Path, so there is no folder to scan.
            If sPath = "" Then
                MsgBox("Please save the file first")
                Return
            End If
            TreeView1.Nodes.Clear()
            Dim oDirInfo As New System.IO.DirectoryInfo(sPath)

            Dim iNode As System.Windows.Forms.TreeNode
            iNode = TreeView1.Nodes.Add("(Root)" + sPath)
            Dim m As String
            Dim nCount As Integer = 0
            ' Slots from 1 hold the keys, growing past 999, and slot 0 stays unused, so AddSubDir
            ' reads the names from index 1 to nNamesCount.
            Dim sNames(999) As String
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                ' Takes the first bracketed text of the item, then strips every space, so "[Smith
                ' 2010] Title" yields the key "Smith2010".
                m = System.Text.RegularExpressions.Regex.Match(clbDatabase.GetText(i), "\[(.*?)\]").Groups(1).Value
                m = System.Text.RegularExpressions.Regex.Replace(m, " *", "")
                If m <> "" Then
                    nCount += 1
                    ' Past slot 999 the array grows by one slot for each new key.
                    If nCount > UBound(sNames) Then ReDim Preserve sNames(nCount)
                    sNames(nCount) = m
                End If
            Next
            ' Recursion starts at the document folder, but AddSubDir only lists files inside its
            ' subfolders, so files lying directly in the document folder get no node.
            AddSubDir(oDirInfo, iNode, nCount, sNames)
        Catch ex As Exception
            MyLog("Error...lblResourcesList_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one node per subfolder and recurses into it before listing its files, so nested folder
    ''' nodes come before that folder's file nodes. Each recursive call has its own Try, so a
    ''' failure inside one subtree is logged and the remaining sibling folders are still scanned.
    ''' </summary>
    Private Sub AddSubDir(ByVal oDir As IO.DirectoryInfo, ByVal oNode As TreeNode, ByVal nNamesCount As Integer, ByRef sNames() As String)
        Try
            Dim iNode As System.Windows.Forms.TreeNode
            Dim fiFiles() As System.IO.FileInfo
            Dim subdirArray() As System.IO.DirectoryInfo
            Dim subdir As System.IO.DirectoryInfo
            subdirArray = oDir.GetDirectories()
            For Each subdir In subdirArray
                iNode = oNode.Nodes.Add(subdir.Name)
                AddSubDir(subdir, iNode, nNamesCount, sNames)
                ' Add the file nodes of this folder
                fiFiles = subdir.GetFiles("*.*")
                Dim fi As System.IO.FileInfo
                For Each fi In fiFiles
                    Dim bFound As Boolean = False
                    For j As Integer = 1 To nNamesCount
                        ' The greedy group keeps everything up to the last dot: "Smith2010.pdf"
                        ' gives "Smith2010" and "a.b.pdf" gives "a.b". A name with no dot gives an
                        ' empty string, which never equals a key because empty keys are skipped.
                        If System.Text.RegularExpressions.Regex.Match(fi.Name, "(.*)\.").Groups(1).Value = sNames(j) Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = False Then
                        iNode.Nodes.Add(fi.Name)
                    End If
                Next
                ' Expands the parent after each subfolder, so the whole scanned tree opens out
                ' level by level.
                oNode.Expand()
            Next
        Catch ex As Exception
            MyLog("Error...AddSubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the path built for the selected node with the program Windows associates with it.
    ''' </summary>
    Private Sub TreeView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick
        Try
            System.Diagnostics.Process.Start(GetTreeItemPath())
        Catch ex As Exception
            MyLog("Error..treeView1_MouseDown.")
        End Try
    End Sub

    ' Whether to suppress the expand or collapse function.

    Private Sub treeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown

        Try
            ' A double-click reaches MouseDown with Clicks = 2 before the TreeView toggles the
            ' node. The flag set here lets BeforeExpand or BeforeCollapse cancel that toggle, so a
            ' double-click opens the file without folding the folder.
            cancelExpandCollapse = e.Clicks > 1
        Catch ex As Exception
            MyLog("Error...treeView1_MouseDown")
        End Try
    End Sub

    Private Sub treeView1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        Try
            ' The flag is cleared right after use, so only the one toggle caused by the
            ' double-click is cancelled and later single-click expands work as usual.
            e.Cancel = cancelExpandCollapse
            cancelExpandCollapse = False
        Catch ex As Exception
            MyLog("Error...treeView1_BeforeExpand")
        End Try
    End Sub

    Private Sub TreeView1_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeCollapse
        Try
            ' Mirrors BeforeExpand: a double-click must neither open nor close the node.
            e.Cancel = cancelExpandCollapse
            cancelExpandCollapse = False
        Catch ex As Exception
            MyLog("Error...TreeView1_BeforeCollapse")
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the selected list entry to a file in one of three ways and opens it.
    ''' </summary>
    Private Sub lbResources_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbResources.DoubleClick
        Try
            Dim oDoc As Word.Document
            oDoc = Globals.ThisAddIn.Application.ActiveDocument
            Dim sPath As String
            sPath = oDoc.Path
            If sPath = "" Then
                MsgBox("Please save the file first")
                Return
            End If

            If Not IsNothing(lbResources.SelectedItem) Then
                Dim sFileName As String
                sFileName = lbResources.SelectedItem
                ' InStr returns the position of ":" or 0, and any nonzero value counts as True. An
                ' entry with a drive letter or scheme is therefore started as it stands.
                If InStr(sFileName, ":") Then
                    System.Diagnostics.Process.Start(sFileName)
                Else
                    ' The "<H>" marker marks a file name relative to the document folder; the
                    ' marker is removed before the path is joined.
                    If System.Text.RegularExpressions.Regex.IsMatch(sFileName, "<H>") Then
                        sFileName = sPath + "\" + System.Text.RegularExpressions.Regex.Replace(sFileName, "<H>", "")
                        System.Diagnostics.Process.Start(sFileName)
                    Else
                        ' Otherwise the entry is "folder\name" without an extension.
                        ' "Ref\Smith2010" gives the folder docPath\Ref\ and the pattern
                        ' "Smith2010.*", and the first file found is opened.
                        sPath = sPath + "\" + System.Text.RegularExpressions.Regex.Match(sFileName, "(.*)\\").Groups(1).Value + "\"
                        sFileName = System.Text.RegularExpressions.Regex.Match(sFileName, "\\(.*)").Groups(1).Value
                        Dim oDirInfo As New System.IO.DirectoryInfo(sPath)
                        Dim fiFiles() As System.IO.FileInfo = oDirInfo.GetFiles(sFileName + ".*")
                        If fiFiles.Count > 0 Then
                            System.Diagnostics.Process.Start(fiFiles(0).FullName)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MyLog("Error...lbResources_DoubleClick")
        End Try
    End Sub
    ' Keep track of the index of the last selected entry in the cmbCitationFormat ComboBox

    Private Sub cmbCitationFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCitationFormat.SelectedIndexChanged
        Try
            ' Skips the reload when the change comes from lblSaveCitationFormats_Click renaming
            ' the item, so the text box keeps the user's edits.
            If bInternalCitationFormatChange = False Then ' only do this change when the change is external
                Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
                Dim sSeparators() As String = System.Text.RegularExpressions.Regex.Split(sCitationFormat, "/")
                Dim sEntry, sEntryName As String
                For Each sEntry In sSeparators
                    ' Settings hold entries like "APA{x}{y}"; the lazy match up to the first "{"
                    ' gives the name "APA".
                    sEntryName = System.Text.RegularExpressions.Regex.Match(sEntry, "(.*?){").Groups(1).Value
                    If sEntryName = cmbCitationFormat.Text Then ' get the format
                        ' The greedy group runs to the last "}". For "APA{x}{y}" it captures
                        ' "x}{y"; removing "{" leaves "x}y", and splitting on "}" gives the lines
                        ' "x" and "y". A new entry "{}{}{}{}" gives "}}}", which splits into four
                        ' empty lines.
                        sEntry = System.Text.RegularExpressions.Regex.Match(sEntry, ".*?{(.*)}").Groups(1).Value
                        sEntry = System.Text.RegularExpressions.Regex.Replace(sEntry, "{", "") ' the close } is already removed
                        tbCitationFormat.Lines = System.Text.RegularExpressions.Regex.Split(sEntry, "}")
                        Exit For
                    End If
                Next
                ' Remembers which item is being edited, so that saving can still find the entry by
                ' its old name after the user types a new name into the combo text.
                nSelectedIndex = cmbCitationFormat.SelectedIndex
            End If
        Catch ex As Exception
            MyLog("Error...cmbCitationFormat_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub lblEditCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
            ' Appends a blank entry with four empty brace groups. Selecting it fires
            ' SelectedIndexChanged, which fills the text box with four empty lines. Nothing is
            ' written to disk until Save is called elsewhere.
            My.Settings.CitationFormat = sCitationFormat + "/" + "New Entry{}{}{}{}"
            cmbCitationFormat.Items.Add("New Entry")
            cmbCitationFormat.SelectedIndex = cmbCitationFormat.Items.Count - 1
        Catch ex As Exception
            MyLog("Error...lblEditCitationFormat_Click")
        End Try
    End Sub

    ' Save the current entry changes
    Private Sub lblSaveCitationFormats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
            Dim sSeparators() As String = System.Text.RegularExpressions.Regex.Split(sCitationFormat, "/")
            Dim sEntry, sEntryName As String
            sCitationFormat = ""
            For Each sEntry In sSeparators
                sEntryName = System.Text.RegularExpressions.Regex.Match(sEntry, "(.*?){").Groups(1).Value
                ' Every entry with that old name is replaced, so duplicate names all take the new
                ' content.
                If sEntryName = cmbCitationFormat.Items(nSelectedIndex) Then
                    sEntryName = cmbCitationFormat.Text
                    bInternalCitationFormatChange = True ' change the name
                    ' Changing the item text can raise SelectedIndexChanged, and the flag stops
                    ' that handler from reloading the old format over the text box.
                    cmbCitationFormat.Items(nSelectedIndex) = cmbCitationFormat.Text
                    bInternalCitationFormatChange = False
                    Dim nTmp As Integer = tbCitationFormat.Lines.Count - 1
                    ' Only the first four text-box lines are kept as brace groups. Name "APA" with
                    ' lines "x" and "y" becomes "APA{x}{y}", and an empty text box gives "APA{}".
                    If nTmp > 3 Then ' only have max of 4 instructions
                        nTmp = 3
                    End If
                    If nTmp < 0 Then
                        sEntryName += "{}"
                    Else
                        For i As Integer = 0 To nTmp
                            sEntryName += "{" + tbCitationFormat.Lines(i) + "}"
                        Next
                    End If
                    If sCitationFormat = "" Then
                        sCitationFormat = sEntryName
                    Else
                        sCitationFormat += "/" + sEntryName
                    End If
                Else
                    If sCitationFormat = "" Then
                        sCitationFormat = sEntry
                    Else
                        sCitationFormat += "/" + sEntry
                    End If
                End If
            Next
            My.Settings.CitationFormat = sCitationFormat
            My.Settings.Save()
        Catch ex As Exception
            MyLog("Error...lblSaveCitationFormats_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Drops every setting entry whose name equals the combo text, but removes only the first
    ''' matching combo item. The result is kept in memory and not saved to disk here.
    ''' </summary>
    Private Sub lblRemoveCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim sCitationFormat As String = My.Settings.CitationFormat.ToString
            Dim sSeparators() As String = System.Text.RegularExpressions.Regex.Split(sCitationFormat, "/")
            Dim sEntry, sEntryName As String
            sCitationFormat = ""
            For Each sEntry In sSeparators
                sEntryName = System.Text.RegularExpressions.Regex.Match(sEntry, "(.*?){").Groups(1).Value
                If sEntryName <> cmbCitationFormat.Text Then
                    If sCitationFormat = "" Then
                        sCitationFormat = sEntry
                    Else
                        sCitationFormat += "/" + sEntry
                    End If
                End If
            Next
            My.Settings.CitationFormat = sCitationFormat
            For i As Integer = 0 To cmbCitationFormat.Items.Count - 1
                If cmbCitationFormat.Items(i) = cmbCitationFormat.Text Then
                    cmbCitationFormat.Items.RemoveAt(i)
                    Exit For
                End If
            Next
            ' Moves the selection back to the first format. When it changes, SelectedIndexChanged
            ' loads that format into the text box.
            If cmbCitationFormat.SelectedIndex > 0 Then
                cmbCitationFormat.SelectedIndex = 0
            End If
        Catch ex As Exception
            MyLog("Error...lblRemoveCitationFormat_Click")
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all the label buttons and shows a pressed state. The sender is late
    ''' bound, so any control with a BackColor property works.
    ''' </summary>
    Private Sub lblAddCitationFormat_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCopyPath.MouseDown, lblResourcesList.MouseDown, lblDesignCitationFormat.MouseDown, lblDesignImportFormat.MouseDown, lblExcecuteImportFormat.MouseDown, lblTryAll.MouseDown, lblDefaultPubmedString.MouseDown, lblSavePubmedString.MouseDown, lblLoadPubmedWebString.MouseDown, lblRemoveSearch.MouseDown
        Try
            sender.backcolor = System.Drawing.Color.OrangeRed
        Catch ex As Exception
            MyLog("Error...lblAddCitationFormat_MouseDown")
        End Try
    End Sub

    Private Sub lblAddCitationFormat_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCopyPath.MouseUp, lblResourcesList.MouseUp, lblDesignCitationFormat.MouseUp, lblDesignImportFormat.MouseUp, lblExcecuteImportFormat.MouseUp, lblTryAll.MouseUp, lblDefaultPubmedString.MouseUp, lblSavePubmedString.MouseUp, lblLoadPubmedWebString.MouseUp, lblRemoveSearch.MouseUp
        Try
            ' Clears the pressed colour set in MouseDown.
            sender.backcolor = System.Drawing.Color.Transparent
        Catch ex As Exception
            MyLog("Error...lblAddCitationFormat_MouseUp")
        End Try
    End Sub

    Private Sub tsbSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSaveSettings.Click
        Try
            Dim saveFileDialog1 As New SaveFileDialog()
            saveFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
            Dim dResult As DialogResult = saveFileDialog1.ShowDialog()
            ' Writes the layout that tsbLoadSettings_Click reads back: a header line, one entry
            ' per line, then blank lines.
            Using outputFile As New System.IO.StreamWriter(saveFileDialog1.FileName)
                ' save citation format
                outputFile.WriteLine("CitationFormat")
                Dim sSeparators() As String = System.Text.RegularExpressions.Regex.Split(My.Settings.CitationFormat, "/")
                For Each sSep As String In sSeparators
                    outputFile.WriteLine(sSep)
                Next
                ' WriteLine(vbCrLf) writes two line breaks. The first blank line is what ends a
                ' section when the file is loaded.
                outputFile.WriteLine(vbCrLf)
                ' save import format
                outputFile.WriteLine("ImportFormat")
                sSeparators = System.Text.RegularExpressions.Regex.Split(My.Settings.ImportFormat, "/")
                For Each sSep As String In sSeparators
                    outputFile.WriteLine(sSep)
                Next
                outputFile.WriteLine(vbCrLf)
                outputFile.Close()
            End Using
        Catch ex As Exception
            MyLog("Error...tsbSaveSettings_Click")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the citation and/or import formats with those in the chosen file. A section that is
    ''' missing from the file leaves its current format unchanged.
    ''' </summary>
    Private Sub tsbLoadSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLoadSettings.Click
        Try
            Dim loadFileDialog As New OpenFileDialog()
            loadFileDialog.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
            Dim dResult As DialogResult = loadFileDialog.ShowDialog()
            Using sr As New System.IO.StreamReader(loadFileDialog.FileName)
                Do While Not sr.EndOfStream
                    Dim sLine As String = sr.ReadLine()
                    If System.Text.RegularExpressions.Regex.IsMatch(sLine, "^CitationFormat") Then
                        Dim sCitationFormat As String = "" ' create a new citation format
                        sLine = sr.ReadLine()
                        cmbCitationFormat.Items.Clear()
                        ' A blank line ends the section. At end of file ReadLine gives Nothing,
                        ' and VB compares Nothing as equal to "", so the loop also stops there.
                        Do While sLine <> ""
                            Dim sName As String = System.Text.RegularExpressions.Regex.Match(sLine, "(.*?){").Groups(1).Value
                            cmbCitationFormat.Items.Add(sName)
                            sCitationFormat += sLine + "/"
                            sLine = sr.ReadLine()
                        Loop
                        ' Removes the trailing "/". A section needs at least one entry; otherwise
                        ' the length is -1, Substring throws, and the whole load ends in the Catch
                        ' before Save runs.
                        sCitationFormat = sCitationFormat.Substring(0, Len(sCitationFormat) - 1)
                        My.Settings.CitationFormat = sCitationFormat ' the \r\n will be added later
                        ' Selecting the first format fires SelectedIndexChanged, which shows its
                        ' lines in the text box.
                        cmbCitationFormat.SelectedIndex = 0
                    ElseIf System.Text.RegularExpressions.Regex.IsMatch(sLine, "^ImportFormat") Then
                        Dim sImportFormat As String = "" ' create a new import format
                        sLine = sr.ReadLine()
                        cmbImportFormat.Items.Clear()
                        Do While sLine <> ""
                            Dim sName As String = System.Text.RegularExpressions.Regex.Match(sLine, "(.*?){").Groups(1).Value
                            cmbImportFormat.Items.Add(sName)
                            sImportFormat += sLine + "/"
                            sLine = sr.ReadLine()
                        Loop
                        sImportFormat = sImportFormat.Substring(0, Len(sImportFormat) - 1)
                        My.Settings.ImportFormat = sImportFormat
                        cmbImportFormat.SelectedIndex = 0
                    End If
                Loop
                sr.Close()

                ' Settings are persisted only after the whole file is read, so a failure partway
                ' through leaves the saved copy as it was.
                My.Settings.Save()
            End Using
        Catch ex As Exception
            MyLog("Error...tsbLoadSettings_Click")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Shows both formats in an editable text dialog, in the same layout as the settings file, and
    ''' parses the text back if the user presses OK.
    ''' </summary>
    Private Sub tsbSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSettings.Click
        Try
            Dim frmSettings As New SettingsForm()
            frmSettings.tbSettings.Text = "CitationFormat" + vbCrLf
            Dim sSeparators() As String = System.Text.RegularExpressions.Regex.Split(My.Settings.CitationFormat, "/")
            For Each s As String In sSeparators
                frmSettings.tbSettings.Text += s + vbCrLf
            Next
            frmSettings.tbSettings.Text += vbCrLf
            frmSettings.tbSettings.Text += "ImportFormat" + vbCrLf
            sSeparators = System.Text.RegularExpressions.Regex.Split(My.Settings.ImportFormat, "/")
            For Each s As String In sSeparators
                frmSettings.tbSettings.Text += s + vbCrLf
            Next
            ' The closing blank lines make sure the split text has empty items after each section,
            ' and those empty items stop the entry loops.
            frmSettings.tbSettings.Text += vbCrLf
            Dim dResult As DialogResult = frmSettings.ShowDialog()
            If dResult = Windows.Forms.DialogResult.OK Then
                sSeparators = System.Text.RegularExpressions.Regex.Split(frmSettings.tbSettings.Text, "\r\n")
                For i As Integer = 0 To sSeparators.Count - 1
                    If System.Text.RegularExpressions.Regex.IsMatch(sSeparators(i), "^CitationFormat") Then
                        Dim sCitationFormat As String = "" ' create a new citation format
                        cmbCitationFormat.Items.Clear()
                        i += 1
                        ' The inner loop advances the outer index itself, so afterwards i points
                        ' at the blank line and the For increment moves on to the next header. A
                        ' section must end with a blank line; running past the last item throws
                        ' and drops into the Catch.
                        Do While sSeparators(i) <> ""
                            Dim sName As String = System.Text.RegularExpressions.Regex.Match(sSeparators(i), "(.*?){").Groups(1).Value
                            cmbCitationFormat.Items.Add(sName)
                            sCitationFormat += sSeparators(i) + "/"
                            i += 1
                        Loop
                        ' As with loading, at least one entry must follow each header for this
                        ' Substring to have a valid length.
                        sCitationFormat = sCitationFormat.Substring(0, Len(sCitationFormat) - 1)
                        My.Settings.CitationFormat = sCitationFormat
                        cmbCitationFormat.SelectedIndex = 0
                    ElseIf System.Text.RegularExpressions.Regex.IsMatch(sSeparators(i), "^ImportFormat") Then
                        Dim sImportFormat As String = "" ' create a new import format
                        cmbImportFormat.Items.Clear()
                        i += 1
                        Do While sSeparators(i) <> ""
                            Dim sName As String = System.Text.RegularExpressions.Regex.Match(sSeparators(i), "(.*?){").Groups(1).Value
                            cmbImportFormat.Items.Add(sName)
                            sImportFormat += sSeparators(i) + "/"
                            i += 1
                        Loop
                        sImportFormat = sImportFormat.Substring(0, Len(sImportFormat) - 1)
                        My.Settings.ImportFormat = sImportFormat
                        cmbImportFormat.SelectedIndex = 0
                    End If
                Next
            End If
            frmSettings.Dispose()
            ' Saves whatever is in My.Settings, including any in-memory changes made by other
            ' handlers, even when the dialog was cancelled.
            My.Settings.Save()
        Catch ex As Exception
            MyLog("Error...tsbSettings_Click")
        End Try
    End Sub

    ''' <summary>
    ''' For each database key, copies a matching file from a folder the user picks into the
    ''' document's Ref folder.
    ''' </summary>
    Private Sub GetReferenceFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetReferenceFileToolStripMenuItem.Click
        Try
            Dim oDoc As Word.Document

            oDoc = Globals.ThisAddIn.Application.ActiveDocument
            Dim sPath As String

            sPath = oDoc.Path
            If sPath = "" Then
                MsgBox("Please save the file first")
                Return
            End If

            Dim folderDlg As New FolderBrowserDialog
            folderDlg.SelectedPath = sPath
            folderDlg.Description = "Select the Folder"
            folderDlg.ShowNewFolderButton = False
            Dim dResult As DialogResult = folderDlg.ShowDialog()
            Dim sFolder As String
            If dResult = DialogResult.OK Then
                sFolder = folderDlg.SelectedPath
            Else
                Return
            End If

            Dim di As New System.IO.DirectoryInfo(sFolder)
            Dim m As String
            Dim s, ss As String
            s = ""
            ss = ""
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                m = System.Text.RegularExpressions.Regex.Match(clbDatabase.GetText(i), "\[(.*?)\]").Groups(1).Value
                m = System.Text.RegularExpressions.Regex.Replace(m, " *", "")
                If m <> "" Then
                    ' A key is only fetched when findPDF returns False. The string s is passed in;
                    ' if it is empty at this point, the Ref folder is used.
                    If Not findPDF(m, sPath, False, s, False) Then
                        If s = "" Then
                            ' no old ref, so create the folder
                            System.IO.Directory.CreateDirectory(sPath + "\" + "Ref")
                            s = sPath + "\" + "Ref"
                        End If
                        ' look for pdf file
                        Dim sFile As String = CheckDir(m, di)
                        If sFile <> "" Then
                            ' The greedy prefix keeps only the last "\name" part.
                            ' "D:\Papers\Smith2010.pdf" gives "\Smith2010.pdf", so the target
                            ' becomes "<doc>\Ref\Smith2010.pdf".
                            s += System.Text.RegularExpressions.Regex.Match(sFile, ".*(\\.*)").Groups(1).Value
                            System.IO.File.Copy(sFile, s)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MyLog("Error...GetReferenceFileToolStripMenuItem_Click")
        End Try
    End Sub
End Class
