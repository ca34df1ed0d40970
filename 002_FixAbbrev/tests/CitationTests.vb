' Citations in the document, through the Cite Manager pane's own code, behind the expiry check.
Imports Word = Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions

''' <summary>
''' Each test drives the panes through their own controls on the UI thread via Host.OnUi and checks
''' the active Word document's fields. Dialog answers are queued with Host.AnswerNextDialog before
''' the click that opens the dialog.
''' </summary>
Public Class CitationTests

    ''' <summary>
    ''' Fields(1) cites sRefRoe, Fields(2) cites sRefDoe then sRefRoe, and Fields(3), after
    ''' "three.", is the reference list. The tests index fields by this order.
    ''' </summary>
    Private Const sDoc As String = "One {{ ADDIN FS.CITE <FSCite>" & Host.sRefRoe & "</FSCite>||(x)}} two {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & Host.sRefRoe & "</FSCite>||(y)}} three." & vbCr & "{{ ADDIN FS.REFLIST ||}}"

    ''' <summary>The pane on sDoc with Doe, Roe and Poe in the list, numbered by an update.</summary>
    Private Shared Function Numbered() As CiteManager
        Dim cm As CiteManager = Host.CiteManagerOn(sDoc)
        Host.OnUi(Sub()
                      ' Rows 0, 1 and 2 of clbDatabase become sRefDoe, sRefRoe and a renamed copy
                      ' of sRefDoe, which sDoc does not cite.
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      cm.AddRef2DBList(Host.sRefDoe.Replace("Doe", "Poe"))
                      ' The update numbers references by first citation. sRefRoe, cited first in
                      ' Fields(1), gets 1 and sRefDoe gets 2, as the insert test's expected "2,3"
                      ' relies on.
                      cm.tsbUpdate.PerformClick()
                      cm.ListOnlyToolStripMenuItem.PerformClick()
                  End Sub)
        Return cm
    End Function

    Private Shared Function Authors(ByVal f As Word.Field) As String
        ' The lazy .*? makes each AU1 pair a separate match, so a field citing two references
        ' gives both first authors, comma-joined in code order.
        Return String.Join(",", Regex.Matches(f.Code.Text, "<AU1>(.*?)</AU1>").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub InsertPutsMarkedAndSelectedReferencesInOneFieldAndNumbersIt()
        Dim cm As CiteManager = Numbered()
        Host.OnUi(Sub()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      ' Selection.Start indexes the document's whole text, so the new field lands
                      ' before "three": after Fields(2) and before the list, which becomes
                      ' Fields(4).
                      Host.App.Selection.Start = doc.Range().Text.IndexOf("three")
                      Host.App.Selection.End = Host.App.Selection.Start
                      ' Row 0 gets 7 in property 4 (the mark) and row 2 is selected. The expected
                      ' code holds sDB(0) then sDB(2), both in one field in list order.
                      cm.clbDatabase.SetProperty(0, 4, 7)
                      cm.clbDatabase.SelectedIndex = 2
                      cm.InsertInDocumentToolStripMenuItem.PerformClick()
                      Dim f As Word.Field = doc.Fields(3)
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & cm.sDB(2) & "</FSCite>", f.Code.Text)
                      ' sRefDoe keeps 2 from the earlier fields, and the newly cited copy takes
                      ' the next number, 3, which the list then shows as entry 3.
                      Assert.Equal("2,3", f.Result.Text)
                      Assert.Contains("3." & vbTab & "Poe J. Title testing.", doc.Fields(4).Result.Text)
                      ' After the insert, property 4 is expected back at 0 on every row, so no
                      ' mark carries into the next job.
                      Assert.All(Enumerable.Range(0, 3), Sub(i) Assert.Equal(0, cm.clbDatabase.GetProperty(i, 4)))
                  End Sub)
    End Sub

    <Fact>
    Public Sub FindHighlightsTheReferencesCitationsAndRemoveClearsThem()
        Dim cm As CiteManager = Numbered()
        Host.OnUi(Sub()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      cm.clbDatabase.SelectedIndex = 0
                      cm.FindThisReferenceInDocumentToolStripMenuItem.PerformClick()
                      ' Row 0 is sRefDoe, cited only in Fields(2); Fields(1) cites only sRefRoe.
                      ' So just the middle field turns yellow.
                      Assert.Equal({Word.WdColorIndex.wdNoHighlight, Word.WdColorIndex.wdYellow, Word.WdColorIndex.wdNoHighlight}, {doc.Fields(1).Highlight, doc.Fields(2).Highlight, doc.Fields(3).Highlight})
                      Assert.Equal(7, cm.clbDatabase.GetProperty(0, 4))
                      ' DocumentOnly clears the highlight but keeps the row's 7. Both, after a
                      ' fresh find, clears the highlight and resets property 4 to 0.
                      cm.DocumentOnlyToolStripMenuItem.PerformClick()
                      Assert.Equal(Word.WdColorIndex.wdNoHighlight, doc.Fields(2).Highlight)
                      Assert.Equal(7, cm.clbDatabase.GetProperty(0, 4))
                      cm.FindThisReferenceInDocumentToolStripMenuItem.PerformClick()
                      cm.BothToolStripMenuItem.PerformClick()
                      Assert.Equal(Word.WdColorIndex.wdNoHighlight, doc.Fields(2).Highlight)
                      Assert.Equal(0, cm.clbDatabase.GetProperty(0, 4))
                  End Sub)
    End Sub

    <Fact>
    Public Sub DeleteFromDocumentListBothAndSelectedFields()
        Dim cm As CiteManager = Numbered()
        Host.OnUi(Sub()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      ' Roe from the selected (second) field only
                      Host.App.Selection.Start = doc.Fields(2).Result.Start
                      Host.App.Selection.End = doc.Fields(2).Result.End
                      cm.clbDatabase.SetProperty(1, 4, 7)
                      Host.SetRightClickedRow(cm, 1)
                      cm.SelectedFromDocumentSelectionToolStripMenuItem.PerformClick()
                      Assert.Equal("Roe", Authors(doc.Fields(1)))
                      Assert.Equal("Doe", Authors(doc.Fields(2)))
                      ' Roe from the document: its last field goes
                      cm.FromDocumentToolStripMenuItem.PerformClick()
                      ' Fields(1) cited only sRefRoe, so removing it from the document deletes
                      ' that field, and the former Fields(2) becomes Fields(1). The list keeps all
                      ' three rows.
                      Assert.Equal(2, doc.Fields.Count)
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & "</FSCite>", doc.Fields(1).Code.Text)
                      Assert.Equal(3, cm.clbDatabase.Items.Count)
                      ' Roe from the list; then Doe from both
                      cm.FromThisListToolStripMenuItem.PerformClick()
                      Assert.Equal(2, cm.clbDatabase.Items.Count)
                      Assert.DoesNotContain(cm.sDB.Cast(Of String), Function(s) s.Contains("<AU1>Roe</AU1>"))
                      cm.ListOnlyToolStripMenuItem.PerformClick()
                      Host.SetRightClickedRow(cm, 0)
                      ' Removing row 0, sRefDoe, from both leaves one list row and deletes its
                      ' last citing field, so only the reference list field remains.
                      cm.FromBothToolStripMenuItem.PerformClick()
                      Assert.Equal(1, cm.clbDatabase.Items.Count)
                      Assert.Equal(1, doc.Fields.Count)
                  End Sub)
    End Sub

    <Fact>
    Public Sub FirstAuthorWithInitialsIsFoundAndRemovedInTheFields()
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & Host.sRefRoe & "</FSCite>||(1,2)}}.")
        Host.OnUi(Sub()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      ' Roe's first author is given initials in Ref Manager.
                      Globals.ThisAddIn.TaskPaneRefMan.Visible = True
                      Dim rm As RefMan = Globals.ThisAddIn.TaskPaneRefMan.Control
                      cm.clbDatabase.SelectedIndex = 1
                      rm.rtbAU1.Text = "Roe, A"
                      ' Ref Manager edits the row selected in clbDatabase. Clicking lblAU1 after
                      ' changing rtbAU1 is expected to write the new first author into the field
                      ' code.
                      Host.Click(rm.lblAU1)
                      Assert.Contains("<AU1>Roe, A</AU1>", doc.Fields(1).Code.Text)
                      cm.clbDatabase.SetProperty(0, 4, 0)
                      ' Row 0 is unmarked, so Find acts on selected row 1. The field is still
                      ' found, although its first author now carries initials.
                      cm.FindThisReferenceInDocumentToolStripMenuItem.PerformClick()
                      Assert.Equal(Word.WdColorIndex.wdYellow, doc.Fields(1).Highlight)
                      Host.SetRightClickedRow(cm, 1)
                      cm.FromDocumentToolStripMenuItem.PerformClick()
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & Host.sRefDoe & "</FSCite>", doc.Fields(1).Code.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub FixOneAbbreviationDefinesItOnceAndShortensTheRest()
        Dim cm As CiteManager = Host.CiteManagerOn("The heart rate (HR) was high. Later the heart rate  (HR) fell, heart rate rose.")
        Host.OnUi(Sub()
                      ' Characters 4 to 19 select "heart rate (HR)", the definition with its
                      ' abbreviation (4 + 15 = 19).
                      Host.App.Selection.Start = 4
                      Host.App.Selection.End = 19
                      cm.btnFixOneAbbrev.PerformClick()
                      ' The defined phrase stays. Each later "heart rate" becomes "HR", whether a
                      ' repeated "(HR)" follows it (here after two spaces) or it stands alone.
                      Assert.Equal("The heart rate (HR) was high. Later the HR fell, HR rose.", Host.App.ActiveDocument.Range().Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub JournalNamesAreFixedFromTheFindReplaceFile()
        Dim cm As CiteManager = Host.CiteManagerOn("In N Engl J Med and in Lancet; not N Engl J Medicine.")
        Dim sFile As String = IO.Path.GetTempFileName()
        ' Each line is "old:new". The colon-less line is expected to change nothing, and "N Engl J
        ' Medicine" stays because no match may end inside a longer word.
        IO.File.WriteAllLines(sFile, {"N Engl J Med:New England Journal of Medicine", "no colon here", "Lancet:The Lancet"})
        Dim sOld As String = Host.Settings.FixesFile
        Try
            Host.Settings.FixesFile = sFile
            Host.OnUi(Sub()
                          cm.tsbFixJournaNames.PerformClick()
                          Assert.Equal("In New England Journal of Medicine and in The Lancet; not N Engl J Medicine.", Host.App.ActiveDocument.Range().Text)
                      End Sub)
            IO.File.AppendAllText(sFile, "Heart:Cor" & vbCrLf)
            ' With no fixes file the user is asked for one; No leaves the text as it is.
            Host.Settings.FixesFile = sFile & ".missing"
            Host.AnswerNextDialog("No")
            Host.OnUi(Sub()
                          cm.tsbFixJournaNames.PerformClick()
                          Assert.StartsWith("In New England", Host.App.ActiveDocument.Range().Text)
                      End Sub)
        Finally
            Host.Settings.FixesFile = sOld
        End Try
    End Sub

    <Fact>
    Public Sub FixesRemoveRepeatedRecordsAndCommentsInTitles()
        Dim sCommented As String = Host.sRefRoe.Replace("Another study.", "Another study. [Comment]")
        ' The field repeats sRefDoe and holds a copy of sRefRoe whose title ends in a bracketed
        ' comment.
        Dim cm As CiteManager = Host.CiteManagerOn("One {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & Host.sRefDoe & sCommented & "</FSCite>||(x)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(sCommented)
                      cm.tsbFixes.PerformClick()
                      Dim sCode As String = Host.App.ActiveDocument.Fields(1).Code.Text
                      ' Fixes should leave one sRefDoe record and strip the comment from the field
                      ' code, from sDB(1) and from the list text.
                      Assert.Equal(1, Regex.Matches(sCode, "<AU1>Doe</AU1>").Count)
                      Assert.DoesNotContain("[Comment]", sCode)
                      Assert.DoesNotContain("[Comment]", cm.sDB(1))
                      Assert.DoesNotContain("[Comment]", cm.clbDatabase.GetText(1))
                  End Sub)
    End Sub

    ''' <summary>
    ''' An EN.CITE code for one record; its accession-num value is expected to end up as the PMID.
    ''' </summary>
    Private Const sEndNote As String = " ADDIN EN.CITE <EndNote><Cite><Author>Doe</Author><Year>2009</Year><RecNum>1</RecNum><record><titles><title>Title testing.</title><secondary-title>Journal Name</secondary-title></titles><pages>123-4</pages><volume>22</volume><accession-num>12345667</accession-num><contributors><authors><author>Doe, J.</author></authors></contributors></record></Cite></EndNote>"

    <Fact>
    Public Sub OtherCitationFieldsAreConvertedAndUnknownOnesHighlighted()
        ' The second field's XY.CITE code matches no known format.
        Dim cm As CiteManager = Host.CiteManagerOn("A {{" & sEndNote & "||(Doe, 2009)}} b {{ ADDIN XY.CITE <Other/>||(?)}}.")
        Host.OnUi(Sub()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      Host.Click(cm.lblTryAll)
                      Assert.Equal(1, cm.clbDatabase.Items.Count)
                      ' Conversion adds one row labelled "[year first-author] title" and rewrites
                      ' the field as FS.CITE around that row's sDB entry. Only the unconvertible
                      ' field turns yellow.
                      Assert.Equal("[2009 Doe] Title testing.", cm.clbDatabase.GetText(0))
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & "</FSCite>", doc.Fields(1).Code.Text)
                      Assert.Contains("<PMID>12345667</PMID>", cm.sDB(0))
                      Assert.Equal(Word.WdColorIndex.wdNoHighlight, doc.Fields(1).Highlight)
                      Assert.Equal(Word.WdColorIndex.wdYellow, doc.Fields(2).Highlight)
                  End Sub)
    End Sub

    <Fact>
    Public Sub EachImportFormatIsTriedOnTheFieldAsItIsAndPagesBelongToTheirCitation()
        Dim sOld As String = Host.Settings.ImportFormat
        ' Two formats separated by "/": "Bad" asks for a notitle tag and "Pages" builds pages from
        ' SP-EP. The shared setting is restored in Finally.
        Host.Settings.ImportFormat = "Bad{ADDIN EN.CITE,<Cite,Author|0,Year|0,notitle,volume,pages,accession-num,SECONDARY_TITLE,authors,author}/Pages{ADDIN EN.CITE,<Cite,Author|0,Year|0,title,volume,SP-EP,accession-num,SECONDARY_TITLE,authors,author}"
        Try
            Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN EN.CITE <EndNote><Cite><Author>Doe</Author><Year>2009</Year><title>First.</title><SP>1</SP><EP>5</EP><authors><author>Doe, J.</author></authors></Cite><Cite><Author>Roe</Author><Year>2001</Year><title>Second.</title><authors><author>Roe, A.</author></authors></Cite></EndNote>||(1,2)}}.")
            Host.OnUi(Sub()
                          Dim doc As Word.Document = Host.App.ActiveDocument
                          ' After "Bad" fails, "Pages" is tried on the unchanged field. SP 1 and
                          ' EP 5 give "1-5" for the first citation only, since the second has
                          ' neither tag.
                          Host.Click(cm.lblTryAll)
                          Dim sCode As String = doc.Fields(1).Code.Text
                          Assert.Equal(Word.WdColorIndex.wdNoHighlight, doc.Fields(1).Highlight)
                          Assert.Contains("<AU1>Doe</AU1>", sCode)
                          Assert.Contains("<PG>1-5</PG>", sCode)
                          Assert.Contains("<AU1>Roe</AU1><YR>2001</YR>", sCode)
                          Assert.Equal(1, Regex.Matches(sCode, "<PG>1-5</PG>").Count)
                      End Sub)
        Finally
            Host.Settings.ImportFormat = sOld
        End Try
    End Sub

    <Fact>
    Public Sub ChosenImportFormatConvertsAndExportsToEndNote()
        Dim cm As CiteManager = Host.CiteManagerOn("A {{" & sEndNote & "||(Doe, 2009)}}.")
        Host.OnUi(Sub()
                      Dim doc As Word.Document = Host.App.ActiveDocument
                      ' Format 0 with target "EN" turns the field back into an EN.CITE code, with
                      ' no MedCite wrapper and the year inside dates.
                      cm.cmbImportFormat.SelectedIndex = 0
                      cm.cmbToFormat.SelectedItem = "EN"
                      Host.Click(cm.lblExcecuteImportFormat)
                      Dim sCode As String = doc.Fields(1).Code.Text
                      Assert.StartsWith(" ADDIN EN.CITE", sCode)
                      Assert.Contains("Doe", sCode)
                      Assert.DoesNotContain("<MedCite>", sCode)
                      Assert.Contains("<dates><year>2009</year></dates>", sCode)
                      Assert.Equal(Word.WdColorIndex.wdNoHighlight, doc.Fields(1).Highlight)
                  End Sub)
    End Sub

    <Fact>
    Public Sub LetterFirstStyleKeepsItsFirstWordAndRemovingItSelectsTheFirstStyle()
        Dim sOld As String = Host.Settings.CitationFormat
        ' Two styles are appended as "name{...}{...}{}". The tests read the first braces as the
        ' list layout and the second as the in-text one; sNoAuthors has an empty author list.
        Host.Settings.CitationFormat = sOld & "/Mine{AU1. TI.}{<AU2, YR>}{}/Plain{TI JN.}{<AU2, YR>}{}"
        Dim sNoAuthors As String = Host.sRefRoe.Replace("<AUS><AU>Roe, A.</AU></AUS>", "<AUS></AUS>")
        Try
            Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & "</FSCite>||(x)}} b {{ ADDIN FS.CITE <FSCite>" & sNoAuthors & "</FSCite>||(y)}}." & vbCr & "{{ ADDIN FS.REFLIST ||}}")
            Host.OnUi(Sub()
                          cm.AddRef2DBList(Host.sRefDoe)
                          cm.AddRef2DBList(sNoAuthors)
                          ' A reference without authors is listed in a style that has no AU.
                          cm.cmbCitationFormat.SelectedItem = "Plain"
                          cm.tsbUpdate.PerformClick()
                          ' The list, Fields(3), shows the author-less reference by its title
                          ' under "Plain".
                          Assert.Contains("Another study", Host.App.ActiveDocument.Fields(3).Result.Text)
                          cm.cmbCitationFormat.SelectedItem = "Mine"
                          cm.tsbUpdate.PerformClick()
                          ' Under "Mine", the first field fills "<AU2, YR>" for sRefDoe as "Doe,
                          ' 2009".
                          Assert.Equal("Doe, 2009", Host.App.ActiveDocument.Fields(1).Result.Text)
                      End Sub)
            ' The dialog removes the current style, "Mine". The pane then falls back to the
            ' setting's first style, and an update numbers the first field "1".
            Host.AnswerNextDialog("OK", Sub(f) Host.Click(CType(f, DesignCitationFormat).lblRemoveCitationFormat))
            Host.OnUi(Sub()
                          Host.Click(cm.lblDesignCitationFormat)
                          Assert.Equal("JAMA", cm.cmbCitationFormat.Text)
                          cm.tsbUpdate.PerformClick()
                          Assert.Equal("1", Host.App.ActiveDocument.Fields(1).Result.Text)
                      End Sub)
        Finally
            Host.Settings.CitationFormat = sOld
        End Try
    End Sub

    <Fact>
    Public Sub CitationStylesAreDesignedAddedSavedAndRemoved()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        ' The queued handler runs inside the modal dialog opened by the next OnUi click, then
        ' answers OK.
        Host.AnswerNextDialog("OK", Sub(f)
                                        Dim d As DesignCitationFormat = f
                                        Host.Click(d.lblAddCitationFormat)
                                        d.cmbCitationFormat.Text = "Mine"
                                        d.tbCitationFormat.Text = "AU1 YR. TI."
                                        Host.Click(d.lblSaveCitationFormats)
                                        Assert.Contains("Title testing.", d.rtbExample.Text)
                                    End Sub)
        Host.OnUi(Sub() Host.Click(cm.lblDesignCitationFormat))
        Host.OnUi(Sub()
                      ' Saving stores the style as "/Mine{AU1 YR. TI.}" in the setting and adds it
                      ' to the pane's style list.
                      Assert.Contains("/Mine{AU1 YR. TI.}", Host.Settings.CitationFormat)
                      Assert.Contains("Mine", cm.cmbCitationFormat.Items.Cast(Of String))
                  End Sub)
        Host.AnswerNextDialog("OK", Sub(f)
                                        Dim d As DesignCitationFormat = f
                                        d.cmbCitationFormat.SelectedItem = "Mine"
                                        Host.Click(d.lblRemoveCitationFormat)
                                    End Sub)
        Host.OnUi(Sub()
                      Host.Click(cm.lblDesignCitationFormat)
                      Assert.DoesNotContain("Mine{", Host.Settings.CitationFormat)
                      Assert.DoesNotContain("Mine", cm.cmbCitationFormat.Items.Cast(Of String))
                  End Sub)
    End Sub

    <Fact>
    Public Sub WithNoDocumentOpenTheDocumentJobsDoNothing()
        Dim cm As CiteManager = Host.CiteManagerOn("text")
        ' The Pubmed pane is fetched while a document is still active.
        Dim pm As Pubmed = Host.OnUi(Function() CType(Globals.ThisAddIn.TaskPanePubmed.Control, Pubmed))
        Dim oldDoc As Word.Document = Host.App.ActiveDocument
        ' With no document, each job must neither log its error nor raise a UI error. Finally
        ' restores the document for later tests.
        Host.App.ActiveDocument = Nothing
        Try
            Host.OnUi(Sub()
                          cm.btnFixOneAbbrev.PerformClick()
                          cm.btnHighlight.PerformClick()
                          pm.tbSearchTerm.Text = "doe j[au]"
                          pm.tsbDocument.PerformClick()
                          Dim sLog As String = CType(Globals.ThisAddIn.formActivityLog, ActivityLog).tbLog.Text
                          Assert.DoesNotContain("Error...btnFixOneAbbrev_Click", sLog)
                          Assert.DoesNotContain("Error...btnHighlight_Click", sLog)
                      End Sub)
            Assert.Empty(Host.UiErrors)
        Finally
            Host.App.ActiveDocument = oldDoc
        End Try
    End Sub

    <Fact>
    Public Sub ImportFormatIsDesignedAndTestedOnTheSelectedField()
        ' The title holds an "&ndash;" entity, which the results are expected to show as a plain
        ' hyphen.
        Dim cm As CiteManager = Host.CiteManagerOn("A {{" & sEndNote.Replace("Title testing.", "Title &ndash; testing.") & "||(Doe, 2009)}}.")
        Dim sResults As String = ""
        ' -2 matches no SelectedIndex, so the check below fails unless the handler reached the
        ' remove step.
        Dim nAfterRemove As Integer = -2
        Host.AnswerNextDialog("Cancel", Sub(f)
                                            Dim t As TestImportFormat = f
                                            ' One format part per line. The results list the found
                                            ' values in this order, e.g. pages, year and first
                                            ' author as "|123-4|2009|Doe|".
                                            t.tbRegexes.Lines = {"EN", "<Cite>", "title", "book", "secondary-title", "issue", "pages", "Year|0", "Author|0", "authors", "author"}
                                            t.btnTest.PerformClick()
                                            Host.Click(t.lblNextCit)
                                            sResults = String.Join("|", t.lbResults.Items.Cast(Of Object).Select(Function(o) o.ToString()))
                                            ' Removing the selected format selects the first.
                                            Host.Click(t.lblAddImportFormat)
                                            Host.Click(t.lblRemoveImportFormat)
                                            nAfterRemove = t.cmbImportFormat.SelectedIndex
                                        End Sub)
        Host.OnUi(Sub()
                      ' Characters 2 to 4 start just after "A ", inside the field, so the dialog
                      ' tests that field.
                      Host.App.Selection.Start = 2
                      Host.App.Selection.End = 4
                      Host.Click(cm.lblDesignImportFormat)
                  End Sub)
        Assert.Contains("FOUND", sResults)
        Assert.Contains("|Title - testing.|", sResults)
        Assert.Contains("|Journal Name|", sResults)
        Assert.Contains("|123-4|2009|Doe|", sResults)
        Assert.Equal(0, nAfterRemove)
        ' On a document without fields, Restart shows nothing.
        cm = Host.CiteManagerOn("text")
        Dim oError As Exception = Nothing
        ' An exception from Restart would be thrown inside the dialog, not to this test, so the
        ' handler catches it into oError for the check below.
        Host.AnswerNextDialog("Cancel", Sub(f)
                                            Try
                                                CType(f, TestImportFormat).btnRestart.PerformClick()
                                            Catch ex As Exception
                                                oError = ex
                                            End Try
                                        End Sub)
        Host.OnUi(Sub() Host.Click(cm.lblDesignImportFormat))
        Assert.Null(oError)
    End Sub

End Class
