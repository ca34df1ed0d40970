' Manages two named format lists kept in application settings, citation formats and import
' formats, and uses the import formats to rewrite citation fields in the active Word document.
' Each list is one string of "Name{...}" entries separated by "/". The lists can be exported to a
' text file, imported from one, or edited in a settings dialog; all three use the same layout of a
' header line, one entry per line, and an empty line closing the section, and after parsing they
' refill the matching combo box with the entry names. ImportFormat parses each import entry into
' sets of regex patterns and options through SplitCodeType2, converts matching document fields
' through XX2FS and optionally FS2EN, and highlights the fields it could not convert. A separate
' menu action uses the recursive CheckDir to find reference files under a chosen folder tree and
' copies them into a reference folder.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    'Delete Citation Format
    Private Sub lblRemoveCitationFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim aFormat() As String
            Dim sFormat As String
            Dim sOut As String
            Dim sName As String
            Dim i As Integer

            sOut = My.Settings.CitationFormat.ToString

            ' Entries are "/"-separated, so the split yields one "Name{...}" string per format.
            ' The name is everything before the first "{", matched lazily.
            aFormat = Regex.Split(sOut, "/")

            sOut = ""
            For Each sFormat In aFormat
                sName = Regex.Match(sFormat, "(.*?){").Groups.Item(1).Value

                ' Every entry with the selected name is dropped, so duplicate names all go. Kept
                ' entries are re-joined with "/" only between them; e.g. "A{..}/B{..}/C{..}" with
                ' B selected becomes "A{..}/C{..}".
                If sName <> cmbCitationFormat.Text Then

                    If sOut = "" Then
                        sOut = sFormat
                    Else
                        sOut = sOut & "/" & sFormat
                    End If
                End If

            Next

            My.Settings.CitationFormat = sOut

            ' Only the first combo item equal to the text is removed, and the loop exits at once
            ' because RemoveAt shifts the later indices.
            For i = 0 To cmbCitationFormat.Items.Count - 1
                If cmbCitationFormat.Items(i) = cmbCitationFormat.Text Then
                    cmbCitationFormat.Items.RemoveAt(i)
                    Exit For
                End If
            Next
            ' After removal the selection returns to the first item; a selection already at 0 or
            ' -1 is left as it is.
            If cmbCitationFormat.SelectedIndex > 0 Then
                cmbCitationFormat.SelectedIndex = 0
            End If

        Catch ex As Exception
            MyLog("Error...lblRemoveCitationFormat_Click")
        End Try

    End Sub

    'Change button color Add Citation Format
    Private Sub lblAddCitationFormat_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCopyPath.MouseDown, lblResourcesList.MouseDown, lblDesignCitationFormat.MouseDown, lblDesignImportFormat.MouseDown, lblExcecuteImportFormat.MouseDown, lblTryAll.MouseDown, lblDefaultPubmedString.MouseDown, lblSavePubmedString.MouseDown, lblLoadPubmedWebString.MouseDown, lblRemoveSearch.MouseDown

        Try
            ' The property is set late-bound on sender, so every label in the Handles list gets
            ' the pressed colour; the MouseUp handler below covers the same labels and restores
            ' transparency.
            sender.backcolor = Color.OrangeRed
        Catch ex As Exception
            MyLog("Error...lblAddCitationFormat_MouseDown")
        End Try


    End Sub
    Private Sub lblAddCitationFormat_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCopyPath.MouseUp, lblResourcesList.MouseUp, lblDesignCitationFormat.MouseUp, lblDesignImportFormat.MouseUp, lblExcecuteImportFormat.MouseUp, lblTryAll.MouseUp, lblDefaultPubmedString.MouseUp, lblSavePubmedString.MouseUp, lblLoadPubmedWebString.MouseUp, lblRemoveSearch.MouseUp
        Try
            sender.backcolor = Color.Transparent
        Catch ex As Exception
            MyLog("Error...lblAddCitationFormat_MouseUp")
        End Try

    End Sub

    'Save Settings
    Private Sub tsbSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSaveSettings.Click
        Try
            Dim aSplitCitationFormat() As String
            Dim aSplitImportFormat() As String
            Dim sSplitCitationFormat As String
            Dim sSplitImportFormat As String
            Dim SaveFileDialog1 As New SaveFileDialog()
            Dim DialogResult As DialogResult

            Try

                SaveFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
                DialogResult = SaveFileDialog1.ShowDialog()


                ' The file holds a header line, one entry per line, and a section break.
                ' WriteLine(vbNewLine) writes the break plus its own line ending, so empty lines
                ' follow each section, and tsbLoadSettings_Click reads the first of them as the
                ' section end.
                Using sFile = New StreamWriter(SaveFileDialog1.FileName)

                    sFile.WriteLine("CitationFormat")
                    aSplitCitationFormat = Regex.Split(My.Settings.CitationFormat, "/")
                    For Each sSplitCitationFormat In aSplitCitationFormat
                        sFile.WriteLine(sSplitCitationFormat)
                    Next
                    sFile.WriteLine(vbNewLine)

                    sFile.WriteLine("ImportFormat")
                    aSplitImportFormat = Regex.Split(My.Settings.ImportFormat, "/")
                    For Each sSplitImportFormat In aSplitImportFormat
                        sFile.WriteLine(sSplitImportFormat)
                    Next
                    sFile.WriteLine(vbNewLine)

                    sFile.Close()


                End Using


            Catch ex As Exception
                MyLog("Error...tsbSaveSettings_Click")
            End Try

        Finally
        End Try
    End Sub
    Private Sub tsbLoadSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLoadSettings.Click
        Try

            Dim sdata As String
            Dim OpenFileDialog1 As New OpenFileDialog()



            OpenFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
            Dim DialogResult = OpenFileDialog1.ShowDialog


            ' A line starting with CitationFormat or ImportFormat opens a section whose entries
            ' run to the first empty line. Other lines are skipped, including the extra empty
            ' lines the save writes.
            Using objReader As New System.IO.StreamReader(OpenFileDialog1.FileName)
                Do While objReader.EndOfStream = False 'Go through the file lines
                    sdata = objReader.ReadLine

                    If Regex.IsMatch(sdata, "^CitationFormat") Then
                        Dim sCitationFormat As String = ""

                        sdata = objReader.ReadLine
                        cmbCitationFormat.Items.Clear()
                        ' VB string comparison treats Nothing as equal to "", so ReadLine
                        ' returning Nothing at end of file also ends the section.
                        Do While sdata <> ""
                            Dim sName As String = Regex.Match(sdata, "(.*?){").Groups.Item(1).Value
                            cmbCitationFormat.Items.Add(sName)
                            ' Each entry is appended with a trailing "/", which the Substring
                            ' below strips; e.g. lines "A{x}" and "B{y}" build "A{x}/B{y}/", then
                            ' "A{x}/B{y}".
                            sCitationFormat = sCitationFormat & sdata & "/"
                            sdata = objReader.ReadLine
                        Loop

                        ' With no entry lines the length is 0, Substring throws, and the outer
                        ' Catch logs it before My.Settings.Save runs.
                        sCitationFormat = sCitationFormat.Substring(0, Len(sCitationFormat) - 1)
                        My.Settings.CitationFormat = sCitationFormat
                        cmbCitationFormat.SelectedIndex = 0

                    ElseIf Regex.IsMatch(sdata, "^ImportFormat") Then

                        Dim sImportFormat As String = ""
                        sdata = objReader.ReadLine
                        cmbImportFormat.Items.Clear()
                        Do While sdata <> ""
                            Dim sName As String = Regex.Match(sdata, "(.*?){").Groups.Item(1).Value
                            cmbImportFormat.Items.Add(sName)
                            sImportFormat = sImportFormat & sdata & "/"
                            sdata = objReader.ReadLine
                        Loop

                        sImportFormat = sImportFormat.Substring(0, Len(sImportFormat) - 1)
                        My.Settings.ImportFormat = sImportFormat
                        ' Clear left the index at -1, so setting it to 0 raises
                        ' cmbImportFormat_SelectedIndexChanged, which shows the first loaded entry
                        ' in tbImportFormat unless bInternalImportFormatChange is set.
                        cmbImportFormat.SelectedIndex = 0

                    End If




                Loop
                objReader.Close()

                ' Settings are saved only after the whole file has been read. If an exception
                ' occurs earlier, the save is skipped, but values already assigned to My.Settings
                ' stay in memory.
                My.Settings.Save()
            End Using


        Catch ex As Exception
            MyLog("Error...tsbLoadSettings_Click")
        Finally

        End Try
    End Sub
    Private Sub tsbSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSettings.Click

        Try

            Dim sCitationFormat As String
            Dim SettingsForm As New SettingsForm
            Dim DialogResult As DialogResult
            Dim aSplitCitationFormat() As String
            Dim aSplitImportFormat() As String
            Dim sSplitCitationFormat As String
            Dim sSplitImportFormat As String
            Dim aFormat() As String
            Dim iFormat As Integer
            Dim sCurScheme As String

            'Show the Settings Form
            SettingsForm.tbSettings.Text = "CitationFormat" & vbNewLine

            ' The dialog text uses the same layout tsbLoadSettings_Click reads, with each section
            ' closed by an empty line, so the parser below can find where each section ends.
            aSplitCitationFormat = Regex.Split(My.Settings.CitationFormat, "/")
            For Each sSplitCitationFormat In aSplitCitationFormat
                SettingsForm.tbSettings.Text = SettingsForm.tbSettings.Text & sSplitCitationFormat & vbNewLine
            Next
            SettingsForm.tbSettings.Text = SettingsForm.tbSettings.Text & vbNewLine

            SettingsForm.tbSettings.Text = SettingsForm.tbSettings.Text & "ImportFormat" & vbNewLine
            aSplitImportFormat = Regex.Split(My.Settings.ImportFormat, "/")
            For Each sSplitImportFormat In aSplitImportFormat
                SettingsForm.tbSettings.Text = SettingsForm.tbSettings.Text & sSplitImportFormat & vbNewLine
            Next
            SettingsForm.tbSettings.Text = SettingsForm.tbSettings.Text & vbNewLine

            DialogResult = SettingsForm.ShowDialog()

            If DialogResult = Windows.Forms.DialogResult.OK Then

                ' Splitting on CRLF gives one element per line; e.g.
                ' "CitationFormat\r\nA{x}\r\n\r\nImportFormat..." yields "CitationFormat", "A{x}",
                ' "", "ImportFormat" and so on.
                aFormat = Regex.Split(SettingsForm.tbSettings.Text, "\r\n")
                For iFormat = 0 To aFormat.Count - 1

                    If Regex.IsMatch(aFormat(iFormat), "^CitationFormat") Then
                        sCitationFormat = ""
                        cmbCitationFormat.Items.Clear()
                        ' The For counter is advanced by hand to step through the entries. It
                        ' stops on the empty line that ends the section, and Next then moves past
                        ' that line. A section with no empty line after it runs the index past the
                        ' array end; the exception is caught and logged.
                        iFormat = iFormat + 1
                        Do While aFormat(iFormat) <> ""
                            sCurScheme = Regex.Match(aFormat(iFormat), "(.*?){").Groups.Item(1).Value
                            cmbCitationFormat.Items.Add(sCurScheme)
                            sCitationFormat = sCitationFormat & aFormat(iFormat) & "/"
                            iFormat = iFormat + 1
                        Loop


                        ' The trailing "/" is stripped as in the loader, and an empty section
                        ' makes Substring throw.
                        sCitationFormat = sCitationFormat.Substring(0, Len(sCitationFormat) - 1)

                        My.Settings.CitationFormat = sCitationFormat
                        cmbCitationFormat.SelectedIndex = 0

                    ElseIf Regex.IsMatch(aFormat(iFormat), "^ImportFormat") Then

                        Dim sImportFormat As String = ""

                        cmbImportFormat.Items.Clear()
                        iFormat = iFormat + 1
                        Do While aFormat(iFormat) <> ""
                            sCurScheme = Regex.Match(aFormat(iFormat), "(.*?){").Groups.Item(1).Value
                            cmbImportFormat.Items.Add(sCurScheme)
                            sImportFormat = sImportFormat & aFormat(iFormat) & "/"
                            iFormat = iFormat + 1
                        Loop

                        sImportFormat = sImportFormat.Substring(0, Len(sImportFormat) - 1)


                        My.Settings.ImportFormat = sImportFormat
                        cmbImportFormat.SelectedIndex = 0

                    End If
                Next

            End If

            ' Dispose and Save run whether or not the dialog returned OK; on Cancel the settings
            ' are saved unchanged.
            SettingsForm.Dispose()

            My.Settings.Save()


        Catch ex As Exception
            MyLog("Error...tsbSettings_Click")
        End Try

    End Sub

    'Reference Button: Add Reference File
    Private Sub GetReferenceFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetReferenceFileToolStripMenuItem.Click

        Try


            Dim i As Integer
            Dim oDoc As Word.Document
            Dim DialogResult As DialogResult
            Dim FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
            Dim di As DirectoryInfo
            Dim sSearch As String
            Dim sResult As String
            Dim sFolderPath As String
            Dim sRefPath As String
            Dim sDocPath As String
            Dim sCurPath As String

            ' Document Path is empty until the document has been saved. It is needed as the
            ' dialog's start folder and as the base of the Ref folder.
            oDoc = Globals.ThisAddIn.Application.ActiveDocument
            sDocPath = oDoc.Path
            If sDocPath = "" Then
                MsgBox("Please save the file first")
                Exit Sub
            End If

            FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
            FolderBrowserDialog.SelectedPath = sDocPath
            FolderBrowserDialog.Description = "Select the Folder"
            FolderBrowserDialog.ShowNewFolderButton = False

            'Information for file being opened
            DialogResult = FolderBrowserDialog.ShowDialog()
            ' Any result other than OK, such as Cancel, ends the action without copying.
            If DialogResult = Windows.Forms.DialogResult.OK Then
                sFolderPath = FolderBrowserDialog.SelectedPath
            Else
                Exit Sub
            End If

            di = New IO.DirectoryInfo(sFolderPath)
            sCurPath = ""
            sRefPath = ""

            For i = 0 To clbDatabase.Items.Count - 1

                ' The search key is the text between the first pair of square brackets in each
                ' item, with all spaces removed; e.g. "Smith [123 45]" gives "12345". Items
                ' without brackets give "" and are skipped.
                sSearch = Regex.Match(clbDatabase.GetText(i), "\[(.*?)\]").Groups.Item(1).Value
                sSearch = Regex.Replace(sSearch, " *", "")

                If sSearch <> "" Then

                    ' Only keys that findPDF reports as not found are looked up in the chosen
                    ' folder. If sRefPath is still empty after the call, it is set to a Ref folder
                    ' under the document folder. CreateDirectory leaves an existing folder as it
                    ' is, and later items reuse the path.
                    If findPDF(sSearch, sDocPath, False, sRefPath, False) = False Then


                        If sRefPath = "" Then
                            System.IO.Directory.CreateDirectory(sDocPath & "\Ref")
                            sRefPath = sDocPath & "\Ref"
                        End If

                        ' CheckDir returns the full path of the first file whose base name equals
                        ' the key, or "" when none does.
                        sResult = CheckDir(sSearch, di)

                        If sResult <> "" Then
                            ' The greedy ".*" makes the group start at the last backslash;
                            ' "C:\lib\sub\12345.pdf" contributes "\12345.pdf", so the copy lands
                            ' at sRefPath & "\12345.pdf". File.Copy does not overwrite: an
                            ' existing target throws, and the outer Catch ends the loop for the
                            ' remaining items.
                            File.Copy(sResult, sRefPath & Regex.Match(sResult, ".*(\\.*)").Groups.Item(1).Value)
                        End If

                    End If
                End If
            Next
        Catch ex As Exception
            MyLog("Error...GetReferenceFileToolStripMenuItem_Click")
        End Try


    End Sub
    ''' <summary>
    ''' Searches the tree under oDir for a file whose name, up to its last dot, equals sFileName
    ''' exactly. It returns that file's full path, or "" when nothing matches.
    ''' </summary>
    Private Function CheckDir(sFileName As String, oDir As IO.DirectoryInfo) As String
        Dim iFile As Integer
        Dim aFileInfo() As IO.FileInfo
        Dim oFile As IO.FileInfo
        Dim aDirInfo() As IO.DirectoryInfo
        Dim sResult As String

        Try
            CheckDir = ""

            ' Subfolders are searched first, deeper levels before a folder's own files.
            aDirInfo = oDir.GetDirectories

            For iFile = 0 To aDirInfo.Length - 1

                ' A non-empty result from any subfolder ends the search at once, so the first
                ' match in this order wins.
                sResult = CheckDir(sFileName, aDirInfo(iFile))

                If Not sResult = "" Then
                    CheckDir = sResult
                    Exit Function
                End If
            Next

            aFileInfo = oDir.GetFiles("*.*")
            For Each oFile In aFileInfo
                ' The greedy "(.*)\." captures up to the last dot: "12345.pdf" gives "12345" and
                ' "a.b.pdf" gives "a.b". A name without a dot gives "", which never equals a
                ' non-empty key.
                If Regex.Match(oFile.Name, "(.*)\.").Groups.Item(1).Value = sFileName Then
                    CheckDir = oFile.FullName
                    Exit Function
                End If
            Next

        Catch ex As Exception
            ' An exception in this folder, such as one from GetDirectories or GetFiles, returns ""
            ' for this subtree only, so the caller's loop goes on with the sibling folders.
            MyLog("Error...CheckDir")
            CheckDir = ""
        End Try

    End Function


    'Active ImportFormat change
    Private Sub cmbImportFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbImportFormat.SelectedIndexChanged
        Dim aFormat() As String
        Dim sFormat As String
        Dim sOut As String
        Dim sName As String

        Try

            ' While bInternalImportFormatChange is True the handler does nothing, leaving
            ' tbImportFormat and nSelectedIndex2 unchanged.
            If bInternalImportFormatChange Then
                Exit Sub
            End If

            sOut = My.Settings.ImportFormat.ToString

            aFormat = Regex.Split(sOut, "/")

            For Each sFormat In aFormat
                sName = Regex.Match(sFormat, "(.*?){").Groups.Item(1).Value

                If sName = cmbImportFormat.Text Then

                    ' The body between the first "{" and the first "}" is split on commas, giving
                    ' one text box line per component; e.g. "X{a,b,c}" shows the lines a, b and c.
                    ' If no entry has the selected name, the text box keeps its previous lines.
                    sFormat = Regex.Match(sFormat, "{(.*?)}").Groups.Item(1).Value
                    tbImportFormat.Lines = Regex.Split(sFormat, ",")
                    Exit For
                End If

            Next
            ' The index is recorded after every handled change, including one where no entry
            ' matched.
            nSelectedIndex2 = cmbImportFormat.SelectedIndex

        Catch ex As Exception
            MyLog("Error...cmbImportFormat_SelectedIndexChanged")
        End Try
    End Sub

    'Converts given ImportCode string in the form of")Field start, "Field end, "field type operator", "field name operator", "field value operator"" to regex strings and regex options
    Private Sub lblTryAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTryAll.Click
        ' bAll defaults to True, so every stored import format is tried on each field. The value
        ' passed here is replaced inside ImportFormat by the document's own setting.
        ImportFormat(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)


    End Sub
    Private Sub lblExcecuteImportFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblExcecuteImportFormat.Click
        ' NormalizeENDataFields runs on the document first; the conversion then uses only the
        ' format selected in cmbImportFormat.
        NormalizeENDataFields(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        ImportFormat(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions, False)


    End Sub

    ''' <summary>
    ''' Converts citation fields in the active document using the stored import formats. When bAll
    ''' is True it tries each format in order; otherwise it uses only the selected one.
    ''' </summary>
    Sub ImportFormat(_bTrackRev As Boolean, Optional ByVal bAll As Boolean = True)

        Dim oDoc As Word.Document
        Dim oApp As Word.Application
        Dim bResult As Boolean
        Dim oField As Word.Field
        Dim sCode As String

        oDoc = Globals.ThisAddIn.Application.ActiveDocument
        oApp = Globals.ThisAddIn.Application
        ' The parameter is overwritten with the document's current TrackRevisions value. Tracking
        ' is then switched off so the field rewrites are not recorded as revisions, and the
        ' Finally block restores the captured value.
        _bTrackRev = oDoc.TrackRevisions

        oDoc.TrackRevisions = False

        Try
            ' Each array has eleven slots (0 to 10), so only the first eleven import formats are
            ' used and later ones are ignored.
            Dim sREFieldStart(10) As String
            Dim sREFieldEnd(10) As String
            Dim sRETypeOp(10) As String
            Dim REOptsTypeOp(10) As RegexOptions
            Dim sRENameOp(10) As String
            Dim REOptsNameOp(10) As RegexOptions
            Dim sREValueOp(10) As String
            Dim REOptsValueOp(10) As RegexOptions
            Dim sRERefNumOp(10) As String
            Dim REOptsRefNumOp(10) As RegexOptions
            Dim sRERefNameOp(10) As String
            Dim REOptsRefNameOp(10) As RegexOptions
            Dim sREPageNumOp(10) As String
            Dim REOptsPageNumOp(10) As RegexOptions
            Dim sREAuthorOp(10) As String
            Dim REOptsAuthorOp(10) As RegexOptions
            Dim sREYearOp(10) As String
            Dim REOptsYearOp(10) As RegexOptions
            Dim sRETitleOp(10) As String
            Dim REOptsTitleOp(10) As RegexOptions

            Dim i As Integer

            Dim ImportFormat As String
            Dim aFormat() As String
            Dim oConvertCode As String
            Dim aFieldSplit() As String
            Dim nchosen As Integer = -1
            Dim iLimit As Integer

            ImportFormat = My.Settings.ImportFormat.ToString

            aFormat = Regex.Split(ImportFormat, "/")

            'Create RegEx strings and options for each import format
            For i = 0 To 10

                ' The loop stops after the last stored format. With three formats it exits at i =
                ' 3, so iLimit = 2 below; with eleven or more it runs to i = 11, so iLimit = 10.
                If i >= aFormat.Count Then
                    Exit For
                End If

                oConvertCode = aFormat(i)

                Dim sTmp As String = Regex.Match(oConvertCode, "(.*?){").Groups.Item(1).Value
                ' nchosen marks the format whose name equals the combo text, and with duplicate
                ' names the last one wins. With no match it stays -1, so the chosen-format branch
                ' indexes -1 and throws, and the Catch logs it.
                If sTmp = cmbImportFormat.Text Then
                    nchosen = i
                End If

                oConvertCode = Regex.Match(oConvertCode, "{(.*?)}").Groups.Item(1).Value
                ' Each body needs at least eleven comma-separated components, in this order: field
                ' start, field end, type, name, value, ref number, ref name, page, author, year
                ' and title. A body with fewer makes an index below throw, which aborts the whole
                ' import, and a comma inside a pattern shifts every later component.
                aFieldSplit = Regex.Split(oConvertCode, ",")

                sREFieldStart(i) = aFieldSplit(0)
                sREFieldEnd(i) = aFieldSplit(1)

                ' Each pattern is reset before parsing, so if SplitCodeType2 fails and logs, the
                ' slot holds "" rather than Nothing.
                sRETypeOp(i) = ""
                SplitCodeType2(aFieldSplit(2), sRETypeOp(i), REOptsTypeOp(i))

                sRENameOp(i) = ""
                SplitCodeType2(aFieldSplit(3), sRENameOp(i), REOptsNameOp(i))

                sREValueOp(i) = ""
                SplitCodeType2(aFieldSplit(4), sREValueOp(i), REOptsValueOp(i))

                sRERefNumOp(i) = ""
                SplitCodeType2(aFieldSplit(5), sRERefNumOp(i), REOptsRefNumOp(i))

                sRERefNameOp(i) = ""
                SplitCodeType2(aFieldSplit(6), sRERefNameOp(i), REOptsRefNameOp(i))

                sREPageNumOp(i) = ""
                SplitCodeType2(aFieldSplit(7), sREPageNumOp(i), REOptsPageNumOp(i))

                sREAuthorOp(i) = ""
                SplitCodeType2(aFieldSplit(8), sREAuthorOp(i), REOptsAuthorOp(i))

                sREYearOp(i) = ""
                SplitCodeType2(aFieldSplit(9), sREYearOp(i), REOptsYearOp(i))

                sRETitleOp(i) = ""
                SplitCodeType2(aFieldSplit(10), sRETitleOp(i), REOptsTitleOp(i))

            Next

            iLimit = i - 1

            ' Every field first goes through NormalizeENDataFields2. Fields whose code text is
            ' Nothing are skipped and keep their highlight.
            For Each oField In oDoc.Fields
                NormalizeENDataFields2(oField)
                If Not IsNothing(oField.Code.Text) Then

                    'Record original code 
                    sCode = oField.Code.Text

                    If bAll Then
                        'try all
                        bResult = False
                        For i = 0 To iLimit

                            ' Each format starts from the field's own code, which a failed one rewrites.
                            sCode = oField.Code.Text
                            ' Check to see if citation text
                            If Regex.IsMatch(sCode, sREFieldStart(i)) Then
                                ' change fields
                                If XX2FS(sCode, sREFieldEnd(i), sRETypeOp(i), REOptsTypeOp(i), sRENameOp(i), REOptsNameOp(i), sREValueOp(i), REOptsValueOp(i), sRERefNumOp(i), REOptsRefNumOp(i), sRERefNameOp(i), REOptsRefNameOp(i), sREPageNumOp(i), REOptsPageNumOp(i), sREAuthorOp(i), REOptsAuthorOp(i), sREYearOp(i), REOptsYearOp(i), sRETitleOp(i), REOptsTitleOp(i)) Then
                                    ' On success, the code as left by XX2FS is wrapped as an
                                    ' FS.CITE field code; e.g. "X" becomes " ADDIN FS.CITE
                                    ' <FSCite>X</FSCite>".
                                    sCode = " ADDIN FS.CITE <FSCite>" & sCode & "</FSCite>"

                                    ' For the EN target the marker is renamed by regex, where the
                                    ' dot matches any character, before FS2EN is called on the
                                    ' code.
                                    If cmbToFormat.Text = "EN" Then
                                        'find all Fs.CITE and convert to EN.CITE and reformat
                                        sCode = Regex.Replace(sCode, "FS.CITE", "EN.CITE")
                                        FS2EN(sCode)

                                    End If

                                    oField.Code.Text = sCode

                                    ' A converted field loses any yellow highlight from an earlier
                                    ' run, and the search stops at the first format that converts
                                    ' it.
                                    oField.Result.HighlightColorIndex = Word.WdColorIndex.wdNoHighlight

                                    bResult = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' Fields that no format converted are highlighted yellow so they can be
                        ' found by eye.
                        If bResult = False Then
                            oField.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                        End If
                    Else
                        'chosen format only
                        If Regex.IsMatch(sCode, sREFieldStart(nchosen)) Then
                            ' Only format nchosen is applied here. A field that fails its start
                            ' pattern or its XX2FS conversion is highlighted yellow.
                            If XX2FS(sCode, sREFieldEnd(nchosen), sRETypeOp(nchosen), REOptsTypeOp(nchosen), sRENameOp(nchosen), REOptsNameOp(nchosen), sREValueOp(nchosen), REOptsValueOp(nchosen), sRERefNumOp(nchosen), REOptsRefNumOp(nchosen), sRERefNameOp(nchosen), REOptsRefNameOp(nchosen), sREPageNumOp(nchosen), REOptsPageNumOp(nchosen), sREAuthorOp(nchosen), REOptsAuthorOp(nchosen), sREYearOp(nchosen), REOptsYearOp(nchosen), sRETitleOp(nchosen), REOptsTitleOp(nchosen)) Then
                                sCode = " ADDIN FS.CITE <FSCite>" & sCode & "</FSCite>"

                                If cmbToFormat.Text = "EN" Then
                                    'find all Fs.CITE and convert to EN.CITE and reformat
                                    sCode = Regex.Replace(sCode, "FS.CITE", "EN.CITE")
                                    FS2EN(sCode)

                                End If

                                oField.Code.Text = sCode

                                oField.Result.HighlightColorIndex = Word.WdColorIndex.wdNoHighlight

                            Else
                                oField.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                            End If
                        Else
                            oField.Result.HighlightColorIndex = Word.WdColorIndex.wdYellow
                        End If
                    End If
                End If
            Next oField

        Catch ex As Exception
            MyLog("Error...lblExcecuteImportFormat_Click")
        Finally
            ' The tracking state captured at entry is restored even when an exception ended the
            ' import.
            oDoc.TrackRevisions = _bTrackRev

        End Try
    End Sub
    ''' <summary>
    ''' Parses "pattern|options" as SplitCodeType2 does, then wraps the pattern as a capture between
    ''' a tag pair; e.g. "AU|17" gives "&lt;AU&gt;(.*)&lt;/AU&gt;" with options 17, that is
    ''' IgnoreCase plus Singleline.
    ''' </summary>
    Sub SplitCode(sInput As String, ByRef sCategory As String, ByRef iOptions As RegexOptions)

        Try

            If Regex.IsMatch(sInput, "\|") Then
                ' The greedy match takes the text up to the last "|" as the pattern and everything
                ' after the first "|" as the options. Val reads the leading number, so non-numeric
                ' or empty text gives 0, which is RegexOptions.None.
                sCategory = Regex.Match(sInput, "(.*)\|").Groups(1).Value
                iOptions = CType(Val(Regex.Match(sInput, "\|(.*)").Groups.Item(1).Value), RegexOptions)
            Else
                sCategory = sInput
                iOptions = RegexOptions.IgnoreCase
            End If

            sCategory = "<" & sCategory & ">(.*)</" & sCategory & ">"

        Catch ex As Exception
            MyLog("Error...SplitCode")
        End Try
    End Sub
    ''' <summary>
    ''' Splits one import component into a regex pattern and a RegexOptions value. "pattern|n" uses
    ''' n as the numeric options value, and text without "|" is taken whole with IgnoreCase; e.g.
    ''' "&lt;year&gt;|0" gives the pattern "&lt;year&gt;" with no options.
    ''' </summary>
    Sub SplitCodeType2(sInput As String, ByRef sCategory As String, ByRef iOptions As RegexOptions)
        Try
            If Regex.IsMatch(sInput, "\|") Then
                sCategory = Regex.Match(sInput, "(.*)\|").Groups(1).Value
                iOptions = CType(Val(Regex.Match(sInput, "\|(.*)").Groups.Item(1).Value), RegexOptions)
            Else
                sCategory = sInput
                iOptions = RegexOptions.IgnoreCase
            End If

        Catch ex As Exception
            MyLog("Error...SplitCodeType2")
        End Try
    End Sub


End Class
