' The Ref Manager pane, from the Cite Manager's list, behind the expiry check.
Imports Word = Microsoft.Office.Interop.Word

Public Class RefManTests

    <Fact>
    Public Sub SelectedReferenceShowsAndItsEditReachesListAndFields()
        ' The field is written {{code||result}}: its code holds both records in one FSCite block
        ' and its result is (1,2). The code's leading space shows again when the field code is
        ' read back.
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & Host.sRefRoe & "</FSCite>||(1,2)}}.")
        Host.OnUi(Sub()
                      ' Doe goes into the list first, so index 0 is Doe and index 1 is Roe.
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      Globals.ThisAddIn.TaskPaneRefMan.Visible = True
                      Dim rm As RefMan = Globals.ThisAddIn.TaskPaneRefMan.Control
                      ' Selecting an entry in the Cite Manager's list fills the Ref Manager from
                      ' that record, including a formatted line with volume 22, year 2009 and
                      ' pages 123-4.
                      cm.clbDatabase.SelectedIndex = 0
                      Assert.Equal("Title testing.", rm.rtbTI.Text)
                      Assert.Equal("12345667", rm.lblPMID.Text)
                      Assert.Equal("Doe J.Title testing.Journal Name.22;2009:123-4", rm.rtbFormatted.Text)
                      ' The document is not saved: the study name alone is copied.
                      Host.Raise(rm.lblStudyName, "OnDoubleClick", EventArgs.Empty)
                      ' The study name is the year followed by the first author: 2009 and Doe.
                      Assert.Equal("2009Doe", Clipboard.GetText())
                      rm.rtbTI.Text = "Edited title."
                      ' The notes hold a backslash and braces, which the reload further down must
                      ' give back unchanged.
                      rm.rtbNotes.Text = "see C:\refs {x}"
                      ' A click on lblAU1 commits the edits. The list entry becomes "[year author]
                      ' title", and the edited record takes Doe's place inside the citation field
                      ' while Roe's record stays as it was.
                      Host.Click(rm.lblAU1)
                      Assert.Equal("[2009 Doe] Edited title.", cm.clbDatabase.GetText(0))
                      Assert.Contains("<TI>Edited title.</TI>", cm.sDB(0))
                      Dim sCode As String = Host.App.ActiveDocument.Fields(1).Code.Text
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & Host.sRefRoe & "</FSCite>", sCode)
                      ' A second edit must still find its record in the field, which by now holds
                      ' the rewritten text, not the first one.
                      rm.rtbTI.Text = "Edited again."
                      Host.Click(rm.lblAU1)
                      Assert.Contains("<TI>Edited again.</TI>", Host.App.ActiveDocument.Fields(1).Code.Text)
                      ' Loaded again, the notes read as typed; a first author given initials is still found in the field.
                      cm.clbDatabase.SelectedIndex = 1
                      cm.clbDatabase.SelectedIndex = 0
                      Assert.Equal("see C:\refs {x}", rm.rtbNotes.Text)
                      rm.rtbAU1.Text = "Doe, J"
                      Host.Click(rm.lblAU1)
                      rm.rtbTI.Text = "Edited with initials."
                      Host.Click(rm.lblAU1)
                      Assert.Contains("<TI>Edited with initials.</TI>", Host.App.ActiveDocument.Fields(1).Code.Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub PdfViewKeepsHistoryAndStudyPathAndPmidSearchWork()
        Host.PubmedSite()
        ' The document is named paper.docx and gets a References folder beside it; the study-name
        ' copy later puts that folder in front of the name.
        Dim cm As CiteManager = Host.CiteManagerOn("text", "paper.docx")
        Dim sRefs As String = IO.Path.Combine(Host.App.ActiveDocument.Path, "References")
        IO.Directory.CreateDirectory(sRefs)
        Host.OnUi(Sub()
                      Dim a As ThisAddIn = Globals.ThisAddIn
                      Dim rm As RefMan = a.TaskPaneRefMan.Control
                      ' Showing a PDF opens the Ref Manager pane, and the label gives the file
                      ' name without folder or extension.
                      a.ShowPDF("C:\refs\first.pdf")
                      Assert.True(a.TaskPaneRefMan.Visible)
                      a.ShowPDF("C:\refs\second.pdf")
                      Assert.Equal("second", rm.lblFileName.Text)
                      Host.Click(rm.lblBack)
                      Assert.Equal("first", rm.lblFileName.Text)
                      Host.Click(rm.lblForward)
                      Assert.Equal("second", rm.lblFileName.Text)
                      Host.Click(rm.lblClose)
                      Assert.Equal("...", rm.lblFileName.Text)
                      a.ShowRefDet(Host.sRefDoe)
                      Host.Raise(rm.lblStudyName, "OnDoubleClick", EventArgs.Empty)
                      Assert.Equal(sRefs & "\2009Doe", Clipboard.GetText())
                      a.TaskPanePubmed.Visible = True
                      ' With the Pubmed pane visible, double-clicking the PMID puts it in the term
                      ' box and runs the search.
                      Host.Raise(rm.lblPMID, "OnDoubleClick", EventArgs.Empty)
                      Dim pm As Pubmed = a.TaskPanePubmed.Control
                      Assert.Equal("12345667", pm.tbSearchTerm.Text)
                      Assert.StartsWith("found: 1", pm.rtbOutput.Text)
                      ' Pasting with Ctrl+V first rewrites the clipboard: one author a line, a title on one line.
                      Clipboard.SetText("Doe J, Roe A")
                      Host.Press(rm.rtbAUs, Keys.Control Or Keys.V)
                      ' The authors are split after each comma, with the comma kept. The title's
                      ' line break is dropped with no space put in its place.
                      Assert.Equal("Doe J," & vbNewLine & "Roe A", Clipboard.GetText())
                      Clipboard.SetText("A title" & vbCrLf & "on two lines")
                      Host.Press(rm.rtbTI, Keys.Control Or Keys.V)
                      Assert.Equal("A titleon two lines", Clipboard.GetText())
                  End Sub)
    End Sub

End Class
