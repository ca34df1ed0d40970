' The Cite Manager's jobs that ask PubMed, against the PubMed stand-in, behind the expiry check.
Public Class PubmedCiteManagerTests

    ''' <summary>
    ''' Host.PubmedSite is called before the Cite Manager is created. The PubMed pane is then made
    ''' visible on the UI thread, and both controls are returned, with the Pubmed pane in Item1 and
    ''' the Cite Manager in Item2.
    ''' </summary>
    Private Shared Function BothPanes(ByVal sText As String, Optional ByVal sName As String = "") As Tuple(Of Pubmed, CiteManager)
        Host.PubmedSite()
        Dim cm As CiteManager = Host.CiteManagerOn(sText, sName)
        Return Host.OnUi(Function()
                             Globals.ThisAddIn.TaskPanePubmed.Visible = True
                             Return Tuple.Create(CType(Globals.ThisAddIn.TaskPanePubmed.Control, Pubmed), cm)
                         End Function)
    End Function

    ''' <summary>
    ''' Two terms joined by "|" are searched with output "PMID TI". Everything after the first
    ''' output line is selected and added with tsbPMID, which gives four rows and clears the
    ''' selection. Next, a PubMed link on the clipboard adds Roe's record, and a bare number on the
    ''' clipboard adds a record whose authors reach Member51.
    ''' </summary>
    <Fact>
    Public Sub SelectedPubmedResultsAndClipboardLinkAreAdded()
        Dim panes = BothPanes("text")
        Dim pm As Pubmed = panes.Item1, cm As CiteManager = panes.Item2
        Host.OnUi(Sub()
                      pm.cmbOutput.Text = "PMID TI"
                      pm.tbSearchTerm.Text = "mood[ti]|heart j[journal]"
                      pm.tsbHere.PerformClick()
                      ' n is the index just past the first line feed, so the selection runs from
                      ' the second line to the end and leaves the first line out.
                      Dim n As Integer = pm.rtbOutput.Text.IndexOf(vbLf) + 1
                      pm.rtbOutput.Select(n, pm.rtbOutput.TextLength - n)
                      cm.tsbPMID.PerformClick()
                      Assert.Equal(4, cm.clbDatabase.Items.Count)
                      Assert.Contains(cm.sDB.Cast(Of String), Function(s) s.Contains("<PMID>99999999</PMID>"))
                      Assert.Contains(cm.sDB.Cast(Of String), Function(s) s.Contains("<PMID>22222223</PMID>"))
                      Assert.Equal(0, pm.rtbOutput.SelectionLength)
                      ' With the output selection now empty, the fifth row comes from the
                      ' clipboard, here a link ending in Roe's PMID 11111111.
                      Clipboard.SetText("http://www.ncbi.nlm.nih.gov/pubmed/11111111")
                      cm.tsbPMID.PerformClick()
                      Assert.Equal(5, cm.clbDatabase.Items.Count)
                      Assert.Contains(cm.sDB.Cast(Of String), Function(s) s.Contains("<AU1>Roe</AU1><YR>2001</YR>") AndAlso s.Contains("<TI>Another study.</TI>"))
                      ' A record with more than fifty authors keeps them all.
                      Clipboard.SetText("51515151")
                      cm.tsbPMID.PerformClick()
                      Assert.Contains(cm.sDB.Cast(Of String), Function(s) s.Contains("Member51"))
                  End Sub)
    End Sub

    ''' <summary>Doe's record with a title PubMed has since changed.</summary>
    Private Shared ReadOnly sOldDoe As String = Host.sRefDoe.Replace("Title testing.", "Old title.")

    ''' <summary>
    ''' The field cites Doe with an old title, followed by Roe. Once the message reads "Completed
    ''' Updating", row 0 must show the current title, and the field's Doe part must equal the new
    ''' sDB(0), with Roe's record unchanged after it.
    ''' </summary>
    <Fact>
    Public Sub MarkedReferencesAreUpdatedFromPubmed()
        Dim cm As CiteManager = BothPanes("A {{ ADDIN FS.CITE <FSCite>" & sOldDoe & Host.sRefRoe & "</FSCite>||(1,2)}}.").Item2
        Host.OnUi(Sub()
                      cm.AddRef2DBList(sOldDoe)
                      cm.UpdateReferenceFromPubmedToolStripMenuItem.PerformClick()
                  End Sub)
        Host.WaitFor(Function() cm.Msg.Text = "Completed Updating")
        Host.OnUi(Sub()
                      Assert.Equal("[2009 Doe] Title testing.", cm.clbDatabase.GetText(0))
                      ' The field must still start with a MedCite record for Doe, so the updated
                      ' record took the first slot.
                      Assert.StartsWith(" ADDIN FS.CITE <FSCite><MedCite><AU1>Doe</AU1>", Host.App.ActiveDocument.Fields(1).Code.Text)
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & Host.sRefRoe & "</FSCite>", Host.App.ActiveDocument.Fields(1).Code.Text)
                  End Sub)
    End Sub

    ''' <summary>
    ''' Row 0 is Doe with "[letter]" added to its title, and row 1 is Roe. Checking only the
    ''' highlighted row 1 must leave row 0's property 4 at 0. Check All must then save Doe's PDF
    ''' under References as a file starting with "%PDF" and set row 0's property 3 to 1. No PDF may
    ''' be written for Roe.
    ''' </summary>
    <Fact>
    Public Sub FreeFullTextPdfIsDownloadedIntoTheReferenceFolder()
        Dim cm As CiteManager = BothPanes("text", "paper.docx").Item2
        Dim sPdf As String = IO.Path.Combine(Host.App.ActiveDocument.Path, "References", "2009Doe.pdf")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe.Replace("Title testing.", "Title testing [letter]."))
                      cm.AddRef2DBList(Host.sRefRoe)
                      ' Only the highlighted row is checked.
                      cm.clbDatabase.SetProperty(0, 4, 0)
                      cm.clbDatabase.SelectedIndex = 1
                      cm.CheckToolStripMenuItem.PerformClick()
                  End Sub)
        Host.WaitFor(Function() cm.clbDatabase.GetProperty(1, 4) = 4 AndAlso Not cm.t.IsAlive)
        Host.OnUi(Sub()
                      Assert.Equal(0, cm.clbDatabase.GetProperty(0, 4))
                      cm.CheckAllToolStripMenuItem.PerformClick()
                  End Sub)
        Host.WaitFor(Function() cm.clbDatabase.GetProperty(1, 4) = 4 AndAlso cm.clbDatabase.GetProperty(0, 2) = 1)
        Assert.StartsWith("%PDF", IO.File.ReadAllText(sPdf))
        Host.OnUi(Sub()
                      Assert.Equal(1, cm.clbDatabase.GetProperty(0, 3))
                      Assert.False(IO.File.Exists(IO.Path.Combine(Host.App.ActiveDocument.Path, "References", "2001Roe.pdf")))
                  End Sub)
    End Sub

    ''' <summary>
    ''' With no document path, Check All is answered with OK and must write no "\2009Doe.pdf". The
    ''' thread t is awaited before checking, and row 0's property 4 must keep its earlier value.
    ''' </summary>
    <Fact>
    Public Sub FreeFullTextCheckOfAnUnsavedDocumentWritesNoPdf()
        Dim cm As CiteManager = BothPanes("text").Item2
        ' Any such file at the current drive's root is deleted first, so the check sees only what
        ' this run writes.
        IO.File.Delete("\2009Doe.pdf")
        Host.AnswerNextDialog("OK")
        Dim nMark As Integer
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      ' The value is read before Check All so that it can be compared once the
                      ' thread t has ended.
                      nMark = cm.clbDatabase.GetProperty(0, 4)
                      cm.CheckAllToolStripMenuItem.PerformClick()
                  End Sub)
        Host.WaitFor(Function() Not cm.t.IsAlive)
        Assert.False(IO.File.Exists("\2009Doe.pdf"))
        ' No row was searched: its mark is as it was.
        Host.OnUi(Sub() Assert.Equal(nMark, cm.clbDatabase.GetProperty(0, 4)))
    End Sub

    ''' <summary>
    ''' With Doe's row selected, GetInTaskpane must put Doe's PMID, 12345667, into the PubMed pane's
    ''' search box and show the abstract text in its output.
    ''' </summary>
    <Fact>
    Public Sub AbstractOfAReferenceShowsInThePubmedPane()
        Dim panes = BothPanes("text")
        Host.OnUi(Sub()
                      panes.Item2.AddRef2DBList(Host.sRefDoe)
                      panes.Item2.clbDatabase.SelectedIndex = 0
                      panes.Item2.GetInTaskpaneToolStripMenuItem.PerformClick()
                      Assert.Equal("12345667", panes.Item1.tbSearchTerm.Text)
                      Assert.Contains("abbreviations such as ECG", panes.Item1.rtbOutput.Text)
                  End Sub)
    End Sub

    ''' <summary>
    ''' The site is stopped before searching, so no answer comes back. The search must then report
    ''' "found: 0", and the caption of the dialog answered with OK is stored in sExpiryAnswered.
    ''' </summary>
    <Fact>
    Public Sub NoAnswerFromPubmedSaysSo()
        Dim pm As Pubmed = Host.PubmedOn("text")
        Host.PubmedSite().Stop()
        Try
            Host.AnswerNextDialog("OK", Sub(f) Host.sExpiryAnswered = f.Text)
            Host.OnUi(Sub()
                          pm.tbSearchTerm.Text = "doe j[au]"
                          pm.tsbHere.PerformClick()
                          Assert.StartsWith("found: 0", pm.rtbOutput.Text)
                      End Sub)
        Finally
            ' Finally restarts the site on nPubmedPort even when an assertion fails, so later
            ' tests still reach it.
            Host.PubmedSite().Start(Host.nPubmedPort)
        End Try
    End Sub

    ''' <summary>
    ''' Two numbered references are pasted into the import form, split into its list and checked in
    ''' PubMed before Accept. The Cite Manager must end with two rows carrying Doe's and Roe's
    ''' PMIDs. The row count is polled because the rows arrive after the click returns.
    ''' </summary>
    <Fact>
    Public Sub ImportedListIsMatchedInPubmedAndAccepted()
        Dim cm As CiteManager = BothPanes("text").Item2
        Host.AnswerNextDialog("Accept", Sub(f)
                                            Dim irl As ImportReferenceList = f
                                            irl.tbRefs.Text = "1. Doe J, Smith AB. Title testing. J Name 2009;22:123-4." & vbCrLf & "2. Roe A. Another study. Other J 2001;3:5-9."
                                            irl.btnToList.PerformClick()
                                            irl.btnCheckPubmed.PerformClick()
                                        End Sub)
        Host.OnUi(Sub() cm.ImportListbetaToolStripMenuItem.PerformClick())
        Host.WaitFor(Function() cm.clbDatabase.Items.Count = 2)
        Host.OnUi(Sub()
                      Assert.Contains(cm.sDB.Cast(Of String), Function(s) s.Contains("<PMID>12345667</PMID>"))
                      Assert.Contains(cm.sDB.Cast(Of String), Function(s) s.Contains("<PMID>11111111</PMID>"))
                  End Sub)
    End Sub

    ''' <summary>
    ''' The tagged import line names the existing row "[2009 Doe] Old title", so it must update that
    ''' row instead of adding one. The list stays at two rows, sDB(0) gains the current title, and
    ''' the field's Doe record is replaced by it, with Roe unchanged after it.
    ''' </summary>
    <Fact>
    Public Sub ImportedLineNamingAListRowUpdatesItAndItsCitations()
        Dim cm As CiteManager = BothPanes("A {{ ADDIN FS.CITE <FSCite>" & sOldDoe & Host.sRefRoe & "</FSCite>||(1,2)}}.").Item2
        Host.OnUi(Sub()
                      cm.AddRef2DBList(sOldDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                  End Sub)
        Host.AnswerNextDialog("Accept", Sub(f)
                                            Dim irl As ImportReferenceList = f
                                            irl.tbRefs.Text = "<T>[2009 Doe] Old title</T><PG>123-4</PG><VO>22</VO><YR>2009</YR>"
                                            irl.btnToList.PerformClick()
                                            irl.btnCheckPubmed.PerformClick()
                                        End Sub)
        Host.OnUi(Sub() cm.ImportListbetaToolStripMenuItem.PerformClick())
        ' sDB(0) is polled for the current title because the update lands after the click returns.
        Host.WaitFor(Function() cm.sDB(0).Contains("<TI>Title testing.</TI>"))
        Host.OnUi(Sub()
                      Assert.Equal(2, cm.clbDatabase.Items.Count)
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & Host.sRefRoe & "</FSCite>", Host.App.ActiveDocument.Fields(1).Code.Text)
                  End Sub)
    End Sub

End Class
