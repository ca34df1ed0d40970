' The Cite Manager's reference list and its files, through the pane's own code, behind the expiry check.
Imports Word = Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions

Public Class ListTests

    ''' <summary>
    ''' Field 1 cites Poe (Doe's record with another first author and an old note) followed by Roe,
    ''' and field 2 cites Doe. The list holds Doe, Poe and Roe in rows 0 to 2. Row 1 (Poe) is picked
    ''' as the merge source and row 0 (Doe) is right-clicked as the kept row, so after the merge
    ''' only two rows remain and Doe survives.
    ''' </summary>
    <Fact>
    Public Sub MergeKeepsTheEditedRecordAndPointsCitationsAtIt()
        ' Poe is derived from Doe by two Replace calls, so the two records differ only in AU1 and
        ' Notes. The merge therefore has to rewrite every citation of Poe, including the one
        ' inside field 1, into the kept Doe record.
        Dim sPoe As String = Host.sRefDoe.Replace("<AU1>Doe</AU1>", "<AU1>Poe</AU1>").Replace("<Notes></Notes>", "<Notes>old note</Notes>")
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & sPoe & Host.sRefRoe & "</FSCite>||(1)}} b {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & "</FSCite>||(2)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(sPoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      ' The row right-clicked before SelectToMerge is taken as the source and the
                      ' row right-clicked afterwards as the target, so these two steps must stay
                      ' in this order. The dialog's rtbNotes showing Poe's "old note" confirms
                      ' that row 1 was taken as the source.
                      Host.SetRightClickedRow(cm, 1)
                      cm.SelectToMergeToolStripMenuItem.PerformClick()
                      Host.SetRightClickedRow(cm, 0)
                  End Sub)
        ' The answer is registered before the click that shows the Merge form. The handler first
        ' checks that the source's notes appear in rtbNotes, then types the merged text into
        ' rtbNotes2, which the kept record must end up carrying.
        Host.AnswerNextDialog("Merge", Sub(f)
                                           Dim mr As MergeReference = f
                                           Assert.Equal("old note", mr.rtbNotes.Text)
                                           mr.rtbNotes2.Text = "merged note"
                                       End Sub)
        Host.OnUi(Sub()
                      cm.MergeWithSelectionToolStripMenuItem.PerformClick()
                      ' Three rows minus the merged Poe leave two. Row 0 is still Doe, but its sDB
                      ' entry now holds the notes typed into rtbNotes2.
                      Assert.Equal(2, cm.clbDatabase.Items.Count)
                      Assert.Contains("<AU1>Doe</AU1>", cm.sDB(0))
                      Assert.Contains("<Notes>merged note</Notes>", cm.sDB(0))
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      ' In field 1, Poe's record is replaced in place by the kept record and Roe's
                      ' part after it stays unchanged. Field 2 already cited Doe and now holds the
                      ' updated record, so both fields end up carrying the identical text of
                      ' sDB(0).
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & Host.sRefRoe & "</FSCite>", doc.Fields(1).Code.Text)
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & "</FSCite>", doc.Fields(2).Code.Text)
                  End Sub)
    End Sub

    ''' <summary>
    ''' This time the source sits above the target. Row 0 (Doe) is picked, row 1 (Roe) gets the
    ''' value 7 in property 4, and row 2 (Poe) is the kept row. Once row 0 is gone, Roe shifts to
    ''' row 0 and must still carry its 7, and Poe, now row 1, must be the selected row.
    ''' </summary>
    <Fact>
    Public Sub MergeFromAboveKeepsTheOtherRowsMarkAndSelectsTheKeptRow()
        Dim sPoe As String = Host.sRefDoe.Replace("<AU1>Doe</AU1>", "<AU1>Poe</AU1>")
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & "</FSCite>||(1)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      cm.AddRef2DBList(sPoe)
                      Host.SetRightClickedRow(cm, 0)
                      cm.SelectToMergeToolStripMenuItem.PerformClick()
                      ' Roe's property 4 is set before the merge so the test can see that the
                      ' value travels with the row when every later index drops by one.
                      cm.clbDatabase.SetProperty(1, 4, 7)
                      Host.SetRightClickedRow(cm, 2)
                  End Sub)
        Host.AnswerNextDialog("Merge")
        Host.OnUi(Sub()
                      cm.MergeWithSelectionToolStripMenuItem.PerformClick()
                      Assert.Equal(2, cm.clbDatabase.Items.Count)
                      Assert.Equal(7, cm.clbDatabase.GetProperty(0, 4))
                      Assert.Equal(1, cm.clbDatabase.SelectedIndex)
                      Assert.Contains("Poe", cm.clbDatabase.GetText(1))
                      ' A right-click on the first row selects it.
                      Dim pt As Drawing.Point = cm.clbDatabase.GetItemRectangle(0).Location + New Drawing.Size(2, 2)
                      Host.Raise(cm.clbDatabase, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, pt.X, pt.Y, 0))
                      ' The row menu is closed after the right-click so that it does not stay open
                      ' while the selection is checked.
                      cm.CLBdatabaseMenu.Close()
                      Assert.Equal(0, cm.clbDatabase.SelectedIndex)
                  End Sub)
    End Sub

    ''' <summary>
    ''' With an empty Head tag, the heading view lists Doe under an "Unclassified" row. Renaming
    ''' that row has to write the new name into the field's empty Head. A second rename then starts
    ''' from a name that contains brackets.
    ''' </summary>
    <Fact>
    Public Sub RenamingUnclassifiedFillsTheFieldsEmptyHeading()
        Dim sNoHead As String = Host.sRefDoe.Replace("<Head>Other</Head>", "<Head></Head>")
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & sNoHead & "</FSCite>||(1)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(sNoHead)
                      cm.tsbHeadings.PerformClick()
                      ' Headings are rows of the list, so the heading row is found by its
                      ' displayed text instead of by a fixed index.
                      cm.clbDatabase.SelectedIndex = RowTexts(cm).IndexOf("Unclassified")
                      cm.tbEditHeading.Text = "Methods (new)"
                      Host.Click(cm.lblHeadingUpdate)
                      Assert.Contains("<Head>Methods (new)</Head>", Host.App.ActiveDocument.Fields(1).Code.Text)
                      ' A heading holding brackets is renamed in the fields as written.
                      cm.tbEditHeading.Text = "Final"
                      ' The old name is now "Methods (new)" from the first rename, and the field's
                      ' Head must change from it to "Final".
                      Host.Click(cm.lblHeadingUpdate)
                      Assert.Contains("<Head>Final</Head>", Host.App.ActiveDocument.Fields(1).Code.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub HeadingRenameReachesListAndFieldsAndMarkedRowsMoveUnderAHeading()
        Dim sRoeCardio As String = Host.sRefRoe.Replace("<Head>Other</Head>", "<Head>Cardio</Head>")
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & "</FSCite>||(1)}} b {{ ADDIN FS.CITE <FSCite>" & sRoeCardio & Host.sRefDoe & "</FSCite>||(2)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(sRoeCardio)
                      cm.tsbHeadings.PerformClick()
                      Dim rows As List(Of String) = RowTexts(cm)
                      Dim nOther As Integer = rows.IndexOf("Other")
                      ' The row texts joined by "|" serve as the failure message, so a missing
                      ' Other heading shows what the list did hold.
                      Assert.True(nOther >= 0, String.Join("|", rows))
                      cm.clbDatabase.SelectedIndex = nOther
                      cm.tbEditHeading.Text = "Methods"
                      Host.Click(cm.lblHeadingUpdate)
                      Assert.Equal("Methods", cm.clbDatabase.GetText(nOther))
                      ' sDB is read at nOther + 1: the test expects Doe's record in the row just
                      ' below its heading and sDB indexed in step with the list rows.
                      Assert.Contains("<Head>Methods</Head>", cm.sDB(nOther + 1))
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      Assert.Contains("<Head>Methods</Head>", doc.Fields(1).Code.Text)
                      ' Roe, marked, moves under the renamed heading
                      Dim nRoe As Integer = rows.FindIndex(Function(s) s.Contains("Roe"))
                      cm.ListOnlyToolStripMenuItem.PerformClick()
                      cm.clbDatabase.SetProperty(nRoe, 4, 7)
                      ' The right-clicked row is Doe's row under Methods, and MoveSelectedHere
                      ' must give the marked Roe that row's heading, both in sDB and in field 2.
                      Host.SetRightClickedRow(cm, nOther + 1)
                      cm.MoveSelectedHereToolStripMenuItem.PerformClick()
                      Dim nMoved As Integer = RowTexts(cm).FindIndex(Function(s) s.Contains("Roe"))
                      Assert.Contains("<Head>Methods</Head>", cm.sDB(nMoved))
                      Assert.Contains("<Head>Methods</Head>", doc.Fields(2).Code.Text)
                      ' Roe and Doe share field 2. Exactly one closing FSCite tag means the field
                      ' still holds a single citation list after Roe's record inside it was
                      ' rewritten.
                      Assert.Equal(1, Regex.Matches(doc.Fields(2).Code.Text, "</FSCite>").Count)
                  End Sub)
    End Sub

    <Fact>
    Public Sub DraggedRowTakesTheHeadingItIsDroppedUnder()
        Dim sRoeCardio As String = Host.sRefRoe.Replace("<Head>Other</Head>", "<Head>Cardio</Head>")
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & sRoeCardio & "</FSCite>||(1)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(sRoeCardio)
                      cm.tsbHeadings.PerformClick()
                      Dim rows As List(Of String) = RowTexts(cm)
                      Dim nDoe As Integer = rows.FindIndex(Function(s) s.Contains("Doe"))
                      ' The dragged row's index is written into itemFromIndex before the drag
                      ' events are raised; the DataObject passed with them carries only the row's
                      ' item.
                      cm.itemFromIndex = rows.FindIndex(Function(s) s.Contains("Roe"))
                      ' DragEventArgs takes screen coordinates, while GetItemRectangle returns
                      ' client ones, hence PointToScreen. The two-pixel offset puts the point
                      ' inside Doe's row.
                      Dim pt As Drawing.Point = cm.clbDatabase.PointToScreen(cm.clbDatabase.GetItemRectangle(nDoe).Location + New Drawing.Size(2, 2))
                      Dim drag As New DragEventArgs(New DataObject(cm.clbDatabase.Items(cm.itemFromIndex)), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.Move)
                      ' DragOver and then DragDrop are raised with the same arguments, in the
                      ' order a real drag delivers them.
                      For Each sEvent As String In {"OnDragOver", "OnDragDrop"}
                          Host.Raise(cm.clbDatabase, sEvent, drag)
                      Next
                      Dim nRoe As Integer = RowTexts(cm).FindIndex(Function(s) s.Contains("Roe"))
                      ' The row directly above Roe after the drop is the Other heading, which
                      ' places Roe under Other.
                      Assert.Equal("Other", cm.clbDatabase.GetText(nRoe - 1))
                      Assert.Equal(rows.Count, cm.clbDatabase.Items.Count)
                      Assert.Contains("<Head>Other</Head>", cm.sDB(nRoe))
                      Assert.Contains("<Head>Other</Head>", Host.App.ActiveDocument.Fields(1).Code.Text)
                      ' Dropped onto the Other heading's row, it stands above it, under Cardio.
                      cm.itemFromIndex = nRoe
                      pt = cm.clbDatabase.PointToScreen(cm.clbDatabase.GetItemRectangle(nRoe - 1).Location + New Drawing.Size(2, 2))
                      drag = New DragEventArgs(New DataObject(cm.clbDatabase.Items(nRoe)), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.Move)
                      For Each sEvent As String In {"OnDragOver", "OnDragDrop"}
                          Host.Raise(cm.clbDatabase, sEvent, drag)
                      Next
                      nRoe = RowTexts(cm).FindIndex(Function(s) s.Contains("Roe"))
                      Assert.Equal("Cardio", cm.clbDatabase.GetText(nRoe - 1))
                      Assert.Contains("<Head>Cardio</Head>", cm.sDB(nRoe))
                      ' A drag over the empty space below the last row draws no marker.
                      pt = cm.clbDatabase.PointToScreen(New Drawing.Point(2, cm.clbDatabase.GetItemRectangle(cm.clbDatabase.Items.Count - 1).Bottom + 2))
                      Host.Raise(cm.clbDatabase, "OnDragOver", New DragEventArgs(New DataObject("x"), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.Move))
                  End Sub)
    End Sub

    ''' <summary>
    ''' Returns the displayed text of every row, headings included, in list order. Tests search it
    ''' by text because positions shift once headings or sorting are applied.
    ''' </summary>
    Private Shared Function RowTexts(ByVal cm As CiteManager) As List(Of String)
        Return Enumerable.Range(0, cm.clbDatabase.Items.Count).Select(Function(i) cm.clbDatabase.GetText(i)).ToList()
    End Function

    ''' <summary>
    ''' Keeps the text inside the first pair of square brackets of each row and joins the pieces
    ''' with "|". For "[2009 Doe] Title testing." it yields "2009 Doe"; a row without brackets
    ''' contributes an empty piece.
    ''' </summary>
    Private Shared Function Rows(ByVal cm As CiteManager) As String
        Return String.Join("|", RowTexts(cm).Select(Function(s) Regex.Match(s, "\[(.*?)\]").Groups(1).Value))
    End Function

    ''' <summary>
    ''' Roe is added before Doe, so a descending sort by year must reorder both the rows and sDB,
    ''' giving Doe (2009) first. An ascending sort then reverses that. A 2015 record added
    ''' afterwards must be put in place by Refresh, because the ascending sort is kept.
    ''' </summary>
    <Fact>
    Public Sub SortByYearBothWaysAndRefreshKeepsTheSort()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefRoe)
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.tsbSortYear.PerformClick()
                      Assert.Equal("2009 Doe|2001 Roe", Rows(cm))
                      Assert.Contains("<AU1>Doe</AU1>", cm.sDB(0))
                      cm.tsbSortYearAscending.PerformClick()
                      Assert.Equal("2001 Roe|2009 Doe", Rows(cm))
                      ' Zed is Doe's record with the year 2009 and the name Doe replaced, so it
                      ' sorts after both existing rows.
                      cm.AddRef2DBList(Host.sRefDoe.Replace("2009", "2015").Replace("Doe", "Zed"))
                      cm.tsbRefresh.PerformClick()
                      Assert.Equal("2001 Roe|2009 Doe|2015 Zed", Rows(cm))
                  End Sub)
    End Sub

    ''' <summary>
    ''' The typing is simulated by setting the text and raising a KeyPress. The result is awaited
    ''' outside the UI call by polling property 6 of row 1, which is Doe's row and contains neither
    ''' "another" nor "roe". Roe's row, whose title holds "Another", must keep 0.
    ''' </summary>
    <Fact>
    Public Sub FilterByWordsHidesOtherRowsAndRemoveShowsThemAgain()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefRoe)
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.tbCLBSearch.Text = "another roe"
                      Host.Raise(cm.tbCLBSearch, "OnKeyPress", New KeyPressEventArgs("e"c))
                  End Sub)
        Host.WaitFor(Function() cm.clbDatabase.GetProperty(1, 6) = 1)
        Host.OnUi(Sub()
                      Assert.Equal(0, cm.clbDatabase.GetProperty(0, 6))
                      ' Clicking the remove label must clear the search box and set Doe's property
                      ' 6 back to 0.
                      Host.Click(cm.lblRemoveSearch)
                      Assert.Equal(0, cm.clbDatabase.GetProperty(1, 6))
                      Assert.Equal("", cm.tbCLBSearch.Text)
                      ' A word that is no valid pattern, while it is typed, leaves the list as it is.
                      cm.tbCLBSearch.Text = "( roe"
                      ' TextChanged is called directly with an unbalanced "(" in the word list.
                      ' Afterwards bHoldRefresh must be False and Doe's property 6 must be
                      ' unchanged.
                      cm.tbCLBSearch_TextChanged()
                      Assert.False(cm.clbDatabase.bHoldRefresh)
                      Assert.Equal(0, cm.clbDatabase.GetProperty(1, 6))
                  End Sub)
    End Sub

    ''' <summary>
    ''' Double and Single set Lines to 2 and 1. All sets property 4 of each row to 7 and puts both
    ''' records, told apart by their years, into sSelectedList, and None clears both. After a third
    ''' row is added, a Ctrl-click toggles row 0 to 7 and back to 0, and a Shift-click on row 2
    ''' leaves rows 0 to 2 all at 7.
    ''' </summary>
    <Fact>
    Public Sub RowHeightAndMarkingByClickAllAndNone()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefRoe)
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.DoubleToolStripMenuItem.PerformClick()
                      Assert.Equal(2, cm.clbDatabase.Lines)
                      cm.SingleToolStripMenuItem.PerformClick()
                      Assert.Equal(1, cm.clbDatabase.Lines)
                      cm.AllToolStripMenuItem.PerformClick()
                      Assert.Equal(7, cm.clbDatabase.GetProperty(1, 4))
                      Assert.Contains("<YR>2001</YR>", cm.sSelectedList)
                      Assert.Contains("<YR>2009</YR>", cm.sSelectedList)
                      cm.NoneToolStripMenuItem.PerformClick()
                      Assert.Equal(0, cm.clbDatabase.GetProperty(1, 4))
                      Assert.Equal("", cm.sSelectedList)
                      ' A click selects its row, then the list's MouseDown reads the keys held.
                      cm.AddRef2DBList(Host.sRefDoe.Replace("2009", "2015").Replace("Doe", "Zed"))
                      Dim clickRow As Action(Of Integer, Keys) = Sub(n, keys)
                                                                     cm.clbDatabase.SelectedIndex = n
                                                                     Dim r As Drawing.Rectangle = cm.clbDatabase.GetItemRectangle(n)
                                                                     Host.HoldKeys(keys, Sub() Host.Raise(cm.clbDatabase, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, r.X + 2, r.Y + 2, 0)))
                                                                 End Sub
                      clickRow(0, Keys.Control)
                      Assert.Equal(7, cm.clbDatabase.GetProperty(0, 4))
                      clickRow(0, Keys.Control)
                      Assert.Equal(0, cm.clbDatabase.GetProperty(0, 4))
                      ' Row 1 is never clicked, yet it must also read 7 after the Shift-click on
                      ' row 2, so the rows between the clicked ones are covered as well.
                      clickRow(2, Keys.Shift)
                      Assert.Equal({7, 7, 7}, Enumerable.Range(0, 3).Select(Function(i) CInt(cm.clbDatabase.GetProperty(i, 4))))
                  End Sub)
    End Sub

    ''' <summary>
    ''' Checking all rows for a saved document ends with row 0's property 2 at 1 and the thread t
    ''' finished, and only then are the presses tried. Three x positions on row 0 are told apart:
    ''' two pixels in on the text, six pixels from the right edge, and sixteen from it.
    ''' </summary>
    <Fact>
    Public Sub PdfAndPmidIconsAnswerAPressAndTheRowsTextOpensNothing()
        Host.PubmedSite()
        Dim cm As CiteManager = Host.CiteManagerOn("text", "paper.docx")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.CheckAllToolStripMenuItem.PerformClick()
                  End Sub)
        Host.WaitFor(Function() cm.clbDatabase.GetProperty(0, 2) = 1 AndAlso Not cm.t.IsAlive)
        Host.OnUi(Sub()
                      Dim a As ThisAddIn = Globals.ThisAddIn
                      ' Counts the literal "Error...OpenWeb" entries in the activity log, so each
                      ' press is judged by whether that count grew.
                      Dim WebLogCount As Func(Of Integer) = Function() Regex.Matches(CType(a.formActivityLog, ActivityLog).tbLog.Text, "Error\.\.\.OpenWeb").Count
                      Dim nWebLogged As Integer = WebLogCount()
                      Dim r As Drawing.Rectangle = cm.clbDatabase.GetItemRectangle(0)
                      Dim press As Action(Of Integer, Keys) = Sub(x, keys) Host.HoldKeys(keys, Sub() Host.Raise(cm.clbDatabase, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, r.Y + 5, 0)))
                      cm.clbDatabase.SelectedIndex = 0
                      ' Shift as on the PMID icon below: a plain press on the text starts a drag.
                      press(r.X + 2, Keys.Shift)
                      ' A Shift press on the text must neither show the reference pane nor add an
                      ' OpenWeb entry.
                      Assert.False(a.TaskPaneRefMan.Visible)
                      Assert.Equal(nWebLogged, WebLogCount())
                      ' Six pixels from the right edge, with no keys held, the press must show the
                      ' RefMan pane naming the file 2009Doe, which is the row's year followed by
                      ' its first author.
                      press(r.Right - 6, Keys.None)
                      Assert.True(a.TaskPaneRefMan.Visible)
                      Assert.Equal("2009Doe", CType(a.TaskPaneRefMan.Control, RefMan).lblFileName.Text)
                      ' This machine has no program for a web page: the page handed on is logged as not opened.
                      press(r.Right - 16, Keys.Shift)
                      Assert.Equal(nWebLogged + 1, WebLogCount())
                  End Sub)
    End Sub

    ''' <summary>
    ''' A custom PubMed address is saved, replaced by the default and then loaded back. Text typed
    ''' into the timeout boxes must reach Settings without any save click. The settings form is then
    ''' accepted after its "All authors" format was renamed to "Short".
    ''' </summary>
    <Fact>
    Public Sub SettingsPubmedWebStringTimeOutsAndTheSettingsForm()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      cm.tbPubmedWebString.Text = "http://www.ncbi.nlm.nih.gov/pubmed/?mine="
                      Host.Click(cm.lblSavePubmedString)
                      Host.Click(cm.lblDefaultPubmedString)
                      Assert.Equal("http://www.ncbi.nlm.nih.gov/pubmed/", cm.tbPubmedWebString.Text)
                      Host.Click(cm.lblLoadPubmedWebString)
                      Assert.Equal("http://www.ncbi.nlm.nih.gov/pubmed/?mine=", cm.tbPubmedWebString.Text)
                      cm.ebWebReqTimeOut.Text = "7"
                      cm.tbPDFDLTimeOut.Text = "9"
                      ' No save label is clicked after typing, so the settings must follow the
                      ' boxes' text as it changes.
                      Assert.Equal("7", Host.Settings.WebTimeOut)
                      Assert.Equal("9", Host.Settings.PDFDownloadTimeOut)
                  End Sub)
        Host.AnswerNextDialog("OK", Sub(f)
                                        Dim sf As SettingsForm = f
                                        sf.tbSettings.Text = sf.tbSettings.Text.Replace("All authors{", "Short{")
                                    End Sub)
        Host.OnUi(Sub()
                      cm.tsbSettings.PerformClick()
                      ' The combo lists the format names in order, each being the text before "{"
                      ' in the stored CitationFormat, as the "/Short{" check shows.
                      Assert.Equal({"JAMA", "Short"}, cm.cmbCitationFormat.Items.Cast(Of String).ToArray())
                      Assert.Contains("/Short{", Host.Settings.CitationFormat)
                  End Sub)
    End Sub

    ''' <summary>
    ''' Settings are saved to a fresh temp file, two of them are then overwritten, and the file is
    ''' loaded back. Both settings must return to their saved values, and the combo must again list
    ''' the names taken from the citation format.
    ''' </summary>
    <Fact>
    Public Sub SettingsSavedToAFileLoadBack()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        ' A new GUID in "N" form (32 hex digits, no dashes) makes the file name unique, so no file
        ' left from another run is read back.
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "fixabbrev-" & Guid.NewGuid.ToString("N") & ".txt")
        Dim sCitationFormat As String = Host.Settings.CitationFormat
        Dim sImportFormat As String = Host.Settings.ImportFormat
        ' The file dialog's one combo box that takes typing is its file name.
        Dim typeName As Action(Of Form) = Sub(f) f.Controls.OfType(Of ComboBox).First(Function(cb) cb.DropDownStyle = ComboBoxStyle.DropDown).Text = sFile
        Host.AnswerNextDialog("Save", typeName)
        Host.OnUi(Sub() cm.tsbSaveSettings.PerformClick())
        Host.OnUi(Sub()
                      ' Both values are changed so that loading the file has something to restore.
                      Host.Settings.CitationFormat = "Other{x}"
                      Host.Settings.ImportFormat = "Other{x}"
                  End Sub)
        Host.AnswerNextDialog("Open", typeName)
        Host.OnUi(Sub()
                      cm.tsbLoadSettings.PerformClick()
                      Assert.Equal(sCitationFormat, Host.Settings.CitationFormat)
                      Assert.Equal(sImportFormat, Host.Settings.ImportFormat)
                      ' The lazy pattern takes each name that starts at the string start or after
                      ' "/" and runs up to the next "{". For "JAMA{…}/Short{…}" it yields JAMA,
                      ' then Short, and the combo must hold exactly those names in that order.
                      Assert.Equal(Regex.Matches(sCitationFormat, "(?:^|/)(.*?){").Cast(Of Match).Select(Function(m) m.Groups(1).Value), cm.cmbCitationFormat.Items.Cast(Of String))
                  End Sub)
    End Sub

    ''' <summary>
    ''' Two cases leave the list alone. Without a saved document, Save and CheckPdfFiles end in the
    ''' message "Save file". For a named document whose folder holds no database file, Load keeps
    ''' Roe's single row, writes nothing into the folder and logs no btnLoad_Click error.
    ''' </summary>
    <Fact>
    Public Sub UnsavedDocumentOrMissingDatabaseFileLeaveTheListAsItIs()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.tsbSave.PerformClick()
                      cm.tsbCheckPdfFiles.PerformClick()
                      Assert.Equal("Save file", cm.Msg.Text)
                  End Sub)
        Dim cm2 As CiteManager = Host.CiteManagerOn("text", "paper.docx")
        Host.OnUi(Sub()
                      cm2.AddRef2DBList(Host.sRefRoe)
                      cm2.tsbLoad.PerformClick()
                      Assert.Equal(1, cm2.clbDatabase.Items.Count)
                      Assert.Empty(IO.Directory.GetFiles(Host.App.ActiveDocument.Path))
                      Assert.DoesNotContain("error..btnLoad_Click", CType(Globals.ThisAddIn.formActivityLog, ActivityLog).tbLog.Text)
                  End Sub)
    End Sub

    ''' <summary>
    ''' References and Data folders with three files are made beside the document. The tree's root
    ''' reads "(Root)" plus the path, and each folder node lists its files. Under References only
    ''' notes.txt is listed, not 2009Doe.pdf. Copying the selected file node's path puts the full
    ''' path on the clipboard.
    ''' </summary>
    <Fact>
    Public Sub ResourceFoldersAreListedAndAnItemsPathCopied()
        Dim cm As CiteManager = Host.CiteManagerOn("text", "paper.docx")
        Dim sPath As String = Host.App.ActiveDocument.Path
        IO.Directory.CreateDirectory(IO.Path.Combine(sPath, "References"))
        IO.Directory.CreateDirectory(IO.Path.Combine(sPath, "Data"))
        IO.File.WriteAllText(IO.Path.Combine(sPath, "References", "2009Doe.pdf"), "%PDF")
        IO.File.WriteAllText(IO.Path.Combine(sPath, "References", "notes.txt"), "n")
        IO.File.WriteAllText(IO.Path.Combine(sPath, "Data", "table.csv"), "1,2")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      Host.Click(cm.lblResourcesList)
                      Dim root As TreeNode = cm.TreeView1.Nodes(0)
                      Assert.Equal("(Root)" & sPath, root.Text)
                      Dim names = root.Nodes.Cast(Of TreeNode).ToDictionary(Function(n) n.Text, Function(n) String.Join(",", n.Nodes.Cast(Of TreeNode).Select(Function(c) c.Text)))
                      Assert.Equal("table.csv", names("Data"))
                      Assert.Equal("notes.txt", names("References"))
                      cm.TreeView1.SelectedNode = root.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Data").Nodes(0)
                      Host.Click(cm.lblCopyPath)
                      ' The expected value joins the parts with a backslash, so it holds only for
                      ' Windows paths.
                      Assert.Equal(sPath & "\Data\table.csv", Clipboard.GetText())
                  End Sub)
    End Sub

    ''' <summary>
    ''' Two PDFs named after the listed records lie two folders deep under "downloads". After
    ''' GetReferenceFile and an OK answer, each must sit in a "Ref" folder beside the document with
    ''' its own content, so the search reaches nested folders.
    ''' </summary>
    <Fact>
    Public Sub GetReferenceFileCopiesEachListedPdfIntoTheRefFolder()
        Dim cm As CiteManager = Host.CiteManagerOn("text", "paper.docx")
        Dim sPath As String = Host.App.ActiveDocument.Path
        Dim sDeep As String = IO.Path.Combine(sPath, "downloads", "2009")
        IO.Directory.CreateDirectory(sDeep)
        IO.File.WriteAllText(IO.Path.Combine(sDeep, "2009Doe.pdf"), "%PDF doe")
        IO.File.WriteAllText(IO.Path.Combine(sDeep, "2001Roe.pdf"), "%PDF roe")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                  End Sub)
        Host.AnswerNextDialog("OK")
        Host.OnUi(Sub() cm.GetReferenceFileToolStripMenuItem.PerformClick())
        ' These checks run after OnUi returns. The two files have different contents, so swapping
        ' the copies would fail.
        Assert.Equal("%PDF doe", IO.File.ReadAllText(IO.Path.Combine(sPath, "Ref", "2009Doe.pdf")))
        Assert.Equal("%PDF roe", IO.File.ReadAllText(IO.Path.Combine(sPath, "Ref", "2001Roe.pdf")))
    End Sub

End Class
