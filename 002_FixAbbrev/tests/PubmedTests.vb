' The Pubmed pane's jobs against the PubMed stand-in, behind the expiry check.
Imports Word = Microsoft.Office.Interop.Word

Public Class PubmedTests

    ''' <summary>
    ''' A search for one author must report four hits, keep all four as records and store each as
    ''' MedCite markup. The display limit of 10 set first is above that count.
    ''' </summary>
    <Fact>
    Public Sub SearchShowsCountAndRecordsAndKeepsThem()
        Dim pm As Pubmed = Host.PubmedOn("text")
        Host.OnUi(Sub()
                      pm.tbDispMax.Text = "10"
                      pm.tbSearchTerm.Text = "doe j[au]"
                      pm.tsbHere.PerformClick()
                      Assert.StartsWith("found: 4", pm.rtbOutput.Text)
                      Assert.Contains("Title testing.", pm.rtbOutput.Text)
                      Assert.Equal(4, pm.nRefs)
                      ' The record at index 1 is the Doe 2009 one, with its tags in the order
                      ' first author, year, author list, title. Only the start is checked, so the
                      ' tags after the title are free.
                      Assert.StartsWith("<MedCite><AU1>Doe</AU1><YR>2009</YR><AUS><AU>Doe, J.</AU><AU>Smith, A. B.</AU></AUS><TI>Title testing.</TI>", pm.sRefs(1))
                  End Sub)
    End Sub

    ''' <summary>
    ''' A bar splits the term into searches run one by one, their hits pooled. Two PMIDs give a
    ''' single count of 2, and both titles appear in the output.
    ''' </summary>
    <Fact>
    Public Sub TermsSplitByBarAreSearchedEach()
        Dim pm As Pubmed = Host.PubmedOn("text")
        Host.OnUi(Sub()
                      pm.tbSearchTerm.Text = "11111111[PMID]|55555555[PMID]"
                      pm.tsbHere.PerformClick()
                      Assert.StartsWith("found: 2", pm.rtbOutput.Text)
                      Assert.Contains("Another study.", pm.rtbOutput.Text)
                      Assert.Contains("Sleep and memory in students.", pm.rtbOutput.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ClipboardAndSelectionAreSearched()
        Dim pm As Pubmed = Host.PubmedOn("See 2005[PDAT] AND heart j[journal] here.")
        Host.OnUi(Sub()
                      ' The clipboard button copies the clipboard text into the term box before
                      ' searching, so the box shows exactly what was searched.
                      Clipboard.SetText("22222222[PMID]")
                      pm.tsbClipboard.PerformClick()
                      Assert.Equal("22222222[PMID]", pm.tbSearchTerm.Text)
                      Assert.StartsWith("found: 1", pm.rtbOutput.Text)
                      Dim sel As Word.Selection = Host.App.Selection
                      ' Start 4 and End 36 span "2005[PDAT] AND heart j[journal] " with the space
                      ' after it. The selection button searches that span, and two hits are
                      ' expected.
                      sel.Start = 4
                      sel.End = 36
                      pm.tsbSelection.PerformClick()
                      Assert.StartsWith("found: 2", pm.rtbOutput.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ResultsGoToTheDocumentsEnd()
        ' The document button sends the output to the end of the active document and leaves the
        ' existing text in front of it.
        Dim pm As Pubmed = Host.PubmedOn("Start.")
        Host.OnUi(Sub()
                      pm.tbSearchTerm.Text = "99999999[PMID]"
                      pm.tsbDocument.PerformClick()
                      Dim sText As String = Host.App.ActiveDocument.Range().Text
                      Assert.StartsWith("Start.", sText)
                      Assert.Contains("Walking and mood", sText)
                  End Sub)
    End Sub

    <Fact>
    Public Sub TermMatchingNothingFindsNone()
        ' A term matching no record still writes the count line, as "found: 0".
        Dim pm As Pubmed = Host.PubmedOn("text")
        Host.OnUi(Sub()
                      pm.tbSearchTerm.Text = "nobody x[au]"
                      pm.tsbHere.PerformClick()
                      Assert.StartsWith("found: 0", pm.rtbOutput.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub CvTemplateFillsJournalVolumeAndPagesOfEachRecordOnly()
        Dim pm As Pubmed = Host.PubmedOn("text")
        Host.OnUi(Sub()
                      ' The click on lblCV switches the output to the CV template before the
                      ' search. The expected line shows first author, title, journal, volume 3,
                      ' year 2001 and pages 5-9.
                      Host.Click(pm.lblCV)
                      pm.tbSearchTerm.Text = "11111111[PMID]"
                      pm.tsbHere.PerformClick()
                      Assert.Contains("Roe, Alice Another study. Other J 3 2001 5-9", pm.rtbOutput.Text)
                      ' 33333333, ahead of print, has no VI and no PG; 12345667 before it has both.
                      pm.tbSearchTerm.Text = "results"
                      pm.tsbHere.PerformClick()
                      Dim sLine As String = pm.rtbOutput.Lines.First(Function(s) s.Contains("White, Ken"))
                      ' 22 and 123-4 are the volume and pages of record 12345667 (its formatted
                      ' line in the Ref Manager test shows them). These checks catch either one
                      ' carried over into the next record's line.
                      Assert.DoesNotContain("22", sLine)
                      Assert.DoesNotContain("123-4", sLine)
                  End Sub)
    End Sub

    <Fact>
    Public Sub OutputTemplatesAreEditedInTheFormatList()
        Dim pm As Pubmed = Host.PubmedOn("text")
        ' The next dialog, a FormatList, is answered OK with two templates on two lines; the
        ' button below is what opens it.
        Host.AnswerNextDialog("OK", Sub(f) CType(f, FormatList).tbList.Text = "YR bAU1 TI" & vbCrLf & "PMID iTI")
        Host.OnUi(Sub()
                      pm.btnEditFormatList.PerformClick()
                      ' The saved setting joins the templates with a slash, and the combo box
                      ' lists them in the order typed.
                      Assert.Equal("YR bAU1 TI/PMID iTI", Host.Settings.PubmedFormats)
                      Assert.Equal({"YR bAU1 TI", "PMID iTI"}, pm.cmbOutput.Items.Cast(Of String).ToArray())
                      pm.cmbOutput.Text = "PMID iTI"
                      pm.tbSearchTerm.Text = "11111111[PMID]"
                      pm.tsbHere.PerformClick()
                      ' "PMID iTI" puts the PMID first and then the title, so record 11111111
                      ' reads "11111111 Another study."
                      Assert.Contains("11111111 Another study.", pm.rtbOutput.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub EnterSearchesBacktickQueriesTheSelectedOutputAndFontSizeRewritesIt()
        Dim pm As Pubmed = Host.PubmedOn("text")
        Host.OnUi(Sub()
                      pm.tbSearchTerm.Text = "11111111[PMID]"
                      ' Enter in the term box runs the same search as the Here button.
                      Host.Press(pm.tbSearchTerm, Keys.Enter)
                      Assert.StartsWith("found: 1", pm.rtbOutput.Text)
                      ' Selecting the seven letters of "Another" and typing a backtick appends
                      ' them to the term after a bar, the separator that splits searches.
                      pm.rtbOutput.Select(pm.rtbOutput.Text.IndexOf("Another"), 7)
                      Host.Raise(pm.rtbOutput, "OnKeyPress", New KeyPressEventArgs("`"c))
                      Assert.Equal("11111111[PMID]|Another", pm.tbSearchTerm.Text)
                      pm.nudFontSize.Value = 30
                      ' The old \fs18 must be gone as well, so the whole output is rewritten at
                      ' the new size, not only text added later.
                      Assert.Contains("\fs30", pm.rtbOutput.Rtf)
                      Assert.DoesNotContain("\fs18", pm.rtbOutput.Rtf)
                  End Sub)
    End Sub

    <Fact>
    Public Sub CtrlShortcutsAddAndDropSearchTagsOnlyWithCtrlHeld()
        Dim pm As Pubmed = Host.PubmedOn("text")
        Host.OnUi(Sub()
                      pm.tbSearchTerm.Text = "doe jd[AU]"
                      ' A plain T, without Ctrl, must leave the term as it was.
                      Host.Press(pm.tbSearchTerm, Keys.T)
                      Assert.Equal("doe jd[AU]", pm.tbSearchTerm.Text)
                      Host.Press(pm.tbSearchTerm, Keys.Control Or Keys.T)
                      Assert.Equal("doe jd[AU] AND [TI]", pm.tbSearchTerm.Text)
                      ' "doe jd[AU]" is 10 characters and " AND " adds 5, so the caret at 15 sits
                      ' just before "[TI]", where the words for the new tag are typed.
                      Assert.Equal(15, pm.tbSearchTerm.SelectionStart)
                      ' Ctrl+Z takes off the " AND [TI]" just added, and Ctrl+X then empties the
                      ' box.
                      Host.Press(pm.tbSearchTerm, Keys.Control Or Keys.Z)
                      Assert.Equal("doe jd[AU]", pm.tbSearchTerm.Text)
                      Host.Press(pm.tbSearchTerm, Keys.Control Or Keys.X)
                      Assert.Equal("", pm.tbSearchTerm.Text)
                  End Sub)
    End Sub

End Class
