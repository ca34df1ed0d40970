' The Ref Manager pane, from the Cite Manager's list, behind the expiry check.
Imports Word = Microsoft.Office.Interop.Word

Public Class RefManTests

    <Fact>
    Public Sub SelectedReferenceShowsAndItsEditReachesListAndFields()
        Dim cm As CiteManager = Host.CiteManagerOn("A {{ ADDIN FS.CITE <FSCite>" & Host.sRefDoe & Host.sRefRoe & "</FSCite>||(1,2)}}.")
        Host.OnUi(Sub()
                      cm.AddRef2DBList(Host.sRefDoe)
                      cm.AddRef2DBList(Host.sRefRoe)
                      Globals.ThisAddIn.TaskPaneRefMan.Visible = True
                      Dim rm As RefMan = Globals.ThisAddIn.TaskPaneRefMan.Control
                      cm.clbDatabase.SelectedIndex = 0
                      Assert.Equal("Title testing.", rm.rtbTI.Text)
                      Assert.Equal("12345667", rm.lblPMID.Text)
                      rm.rtbTI.Text = "Edited title."
                      Host.Click(rm.lblAU1)
                      Assert.Equal("[2009 Doe] Edited title.", cm.clbDatabase.GetText(0))
                      Assert.Contains("<TI>Edited title.</TI>", cm.sDB(0))
                      Dim sCode As String = Host.App.ActiveDocument.Fields(1).Code.Text
                      Assert.Equal(" ADDIN FS.CITE <FSCite>" & cm.sDB(0) & Host.sRefRoe & "</FSCite>", sCode)
                  End Sub)
    End Sub

End Class
