' The Cite Manager's events that its controls raise, each through the pane's own code, behind the
' expiry check.
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Each test opens a fresh document through Host.CiteManagerOn, then runs all its steps on the UI
''' thread through Host.OnUi, pressing the pane's buttons and menu items with PerformClick and
''' checking the pane's list, its parallel record store sDB and the document's fields and
''' highlights. Row i of clbDatabase and sDB(i) always describe the same record, which several tests
''' check side by side. Host runs the tests one at a time, and each test builds its own document and
''' panes.
''' </summary>
Public Class CiteManagerEventTests

    <Fact>
    Public Sub LoadFillsStylesAndSettings()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        ' Control state is read inside OnUi because the controls belong to the host's UI thread.
        Host.OnUi(Sub()
                      Assert.True(cm.cmbCitationFormat.Items.Count > 0)
                      Assert.Equal(0, cm.cmbCitationFormat.SelectedIndex)
                      Assert.Equal(Host.Settings.WebTimeOut, cm.ebWebReqTimeOut.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub AddBlankReferenceOpensItInRefManager()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      ' On an empty list, the add button creates one blank record, selects it and
                      ' hands that same record to the reference manager pane.
                      cm.tsbAdd.PerformClick()
                      Assert.Equal(1, cm.clbDatabase.Items.Count)
                      Assert.Equal(0, cm.clbDatabase.SelectedIndex)
                      Assert.True(Globals.ThisAddIn.TaskPaneRefMan.Visible)
                      Assert.Equal(cm.sDB(0), Globals.ThisAddIn.RefManReference)
                  End Sub)
    End Sub

    <Fact>
    Public Sub SaveNextToDocumentAndLoadBack()
        Dim cm As CiteManager = Host.CiteManagerOn("text", "paper.docx")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      cm.tsbSave.PerformClick()
                      ' The save writes a file with the document's name and a .txt extension into
                      ' the document's folder, which is why this test names the document.
                      Dim sFile As String = IO.Path.Combine(Host.App.ActiveDocument.Path, "paper.txt")
                      Dim lines() As String = IO.File.ReadAllLines(sFile)
                      Assert.StartsWith("<Settings><Format>" & cm.cmbCitationFormat.Text, lines(0))
                      ' With two records added, the file holds three lines: the settings line
                      ' first, then one line per record.
                      Assert.Equal(3, lines.Length)
                      ' Both the rows and sDB are emptied, so the load has to rebuild both of them
                      ' from the file.
                      cm.clbDatabase.Items.Clear()
                      cm.sDB.Clear()
                      cm.tsbLoad.PerformClick()
                      Assert.Equal(2, cm.clbDatabase.Items.Count)
                      Assert.Contains(cm.sDB.Cast(Of String), Function(s) s.Contains("<AU1>Roe</AU1>"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub RefManagerEditReachesTheList()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.clbDatabase.SelectedIndex = 0
                      ' Setting CitManReference writes the edit into the selected row, changing
                      ' both its text and its stored record.
                      Globals.ThisAddIn.CitManReference = Host.sRefDoe.Replace("Title testing.", "New title.")
                      Assert.Contains("New title.", cm.clbDatabase.GetText(0))
                      Assert.Contains("<TI>New title.</TI>", cm.sDB(0))
                  End Sub)
    End Sub

    <Fact>
    Public Sub GetReferencesFromDocumentFillsTheList()
        ' Doe is already in the list and Roe is not, so the document adds only Roe, placing it
        ' after Doe as the second row.
        Dim cm As CiteManager = Host.CiteManagerOn("See {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & Host.sRefRoe & "</FSCite>||(1,2)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.GetReferencesFromDocumentToolStripMenuItem.PerformClick()
                      Assert.Equal(2, cm.clbDatabase.Items.Count)
                      Assert.Contains("Roe", cm.clbDatabase.GetText(1))
                      ' The listed record is written back into the field, the new one kept as it was.
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & Host.sRefRoe & "</FSCite>", Host.App.ActiveDocument.Fields(1).Code.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub DocumentSelectionMarksItsRows()
        ' Doe is cited in the first field and Roe in the second, and the selection set below
        ' begins at the start of the document.
        Dim cm As CiteManager = Host.CiteManagerOn("One {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & "</FSCite>||(1)}} two {{ ADDIN FS.CITE <FSCite>" & Host.sRefRoe & "</FSCite>||(2)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      Dim sel As Word.Selection = Host.App.Selection
                      sel.Start = 0
                      sel.End = 8
                      cm.DocumentSelectionInDatabaseToolStripMenuItem.PerformClick()
                      ' Doe's row, cited inside the selection, takes the value 7 in property 4,
                      ' while Roe's row, cited outside it, keeps 0.
                      Assert.Equal(7, cm.clbDatabase.GetProperty(0, 4))
                      Assert.Equal(0, cm.clbDatabase.GetProperty(1, 4))
                  End Sub)
    End Sub

    <Fact>
    Public Sub HighlightAndRemoveHighlightOnTheText()
        Dim cm As CiteManager = Host.CiteManagerOn("ECG and ECGs; an ECG.")
        Host.OnUi(Sub()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      doc.Selection.Start = 0
                      doc.Selection.End = 3
                      cm.btnHighlight.PerformClick()
                      ' Selecting "ECG" marks that word at characters 0 to 2 and again at 17 to
                      ' 19, while the "ECG" at 8 to 10 inside "ECGs" stays unmarked, which gives
                      ' the 21-character pattern.
                      Assert.Equal("YYY..............YYY.", String.Concat(doc.Highlights.Select(Function(h) If(h = Word.WdColorIndex.wdYellow, "Y", "."))))
                      cm.btnRemoveHighlight.PerformClick()
                      Assert.All(doc.Highlights, Sub(h) Assert.Equal(Word.WdColorIndex.wdNoHighlight, h))
                  End Sub)
    End Sub

    ''' <summary>
    ''' Roe is cited first, then Doe and Roe together, and the final field is the reference list
    ''' that the update fills.
    ''' </summary>
    Private Const sTwoCitations As String = "One {{ ADDIN FS.CITE <FSCite>" & Host.sRefRoe & "</FSCite>||(x)}} two {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & Host.sRefRoe & "</FSCite>||(y)}}." & vbCr & "{{ ADDIN FS.REFLIST ||}}"

    <Fact>
    Public Sub UpdateNumbersCitationsAndBuildsReferenceList()
        Dim cm As CiteManager = Host.CiteManagerOn(sTwoCitations)
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      ' Numbers follow the order of first citation, so Roe becomes 1 and Doe 2,
                      ' and the second field shows "1,2" in ascending order even though Doe is
                      ' listed first in its code.
                      cm.tsbUpdate.PerformClick()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      Assert.Equal("1", doc.Fields(1).Result.Text)
                      Assert.Equal("1,2", doc.Fields(2).Result.Text)
                      Assert.Matches("1\.\tRoe A\. Another study\. Other Journal\. 2001;3:5-9\.\r2\.\tDoe J\. Title testing\.", doc.Fields(3).Result.Text)
                      ' Each row's text takes the form number-[year author] title, and the update
                      ' renumbers the rows without reordering them.
                      Assert.Equal("2-[2009 Doe] Title testing.", cm.clbDatabase.GetText(0))
                      Assert.Equal("1-[2001 Roe] Another study.", cm.clbDatabase.GetText(1))
                  End Sub)
    End Sub

    <Fact>
    Public Sub SortByAuthorAndByIndex()
        Dim cm As CiteManager = Host.CiteManagerOn(sTwoCitations)
        Host.OnUi(Sub()
                      ' Here the list starts as Roe then Doe, so each sort has to move the rows
                      ' and sDB together.
                      cm.AddRef2DBList(Host.sRefRoe)
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.tsbUpdate.PerformClick()
                      ' Sorting by author puts Doe ahead of Roe, and sorting by index then brings
                      ' back Roe, number 1, as the first row.
                      cm.tsbSortAuthor.PerformClick()
                      Assert.Contains("Doe", cm.clbDatabase.GetText(0))
                      Assert.Contains("<AU1>Doe</AU1>", cm.sDB(0))
                      cm.tsbSortIndex.PerformClick()
                      Assert.StartsWith("1-[2001 Roe]", cm.clbDatabase.GetText(0))
                      Assert.Contains("<AU1>Roe</AU1>", cm.sDB(0))
                  End Sub)
    End Sub

    <Fact>
    Public Sub HeadingRowOpensItsEditorAndDragComesBackAfterTheTimer()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      ' The headings button adds a heading row above the record, which makes two
                      ' rows; the heading row has 0 for HasCode.
                      cm.tsbHeadings.PerformClick()
                      Assert.Equal(2, cm.clbDatabase.Items.Count)
                      Assert.Equal(0, cm.clbDatabase.GetProperty(0, CustomCheckedListBox.DataIndex.HasCode))
                      ' Selecting the heading row shows its editor in layout row 2 at a height of
                      ' 32 and starts the timer that turns drag and drop back on.
                      cm.clbDatabase.SelectedIndex = 0
                      Assert.True(cm.tbEditHeading.Visible)
                      Assert.Equal(32, cm.tlpCLB.RowStyles(2).Height)
                      Assert.True(cm.TimerReEnableDragDrop.Enabled)
                  End Sub)
        ' The sleep happens outside OnUi so the UI thread stays free to run the timer's tick,
        ' which stops the timer.
        Threading.Thread.Sleep(1000)
        Host.OnUi(Sub() Assert.False(cm.TimerReEnableDragDrop.Enabled))
        ' Any exception that an event handler threw on the UI thread would have been collected in
        ' UiErrors rather than failing the test directly.
        Assert.Empty(Host.UiErrors)
    End Sub

    <Fact>
    Public Sub RemoveIconsClearsThePdfAndPmidFlags()
        ' The document gets its own folder and name here, as in the save test.
        Dim cm As CiteManager = Host.CiteManagerOn("text", "paper.docx")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      ' The PDF check sets IsHighlighted to 1 on Doe's row, and removing the icons
                      ' sets it back to 0.
                      cm.tsbCheckPdfFiles.PerformClick()
                      Assert.Equal(1, cm.clbDatabase.GetProperty(0, CustomCheckedListBox.DataIndex.IsHighlighted))
                      cm.tsbRemoveIcons.PerformClick()
                      Assert.Equal(0, cm.clbDatabase.GetProperty(0, CustomCheckedListBox.DataIndex.IsHighlighted))
                  End Sub)
    End Sub

End Class
