' Panes and ribbon, and the activity log: behind the expiry check, through the add-in's own code.
Public Class RibbonTests

    <Fact>
    Public Sub TogglesShowHideAndFollowPanesAndButtonRebuildsThem()
        Dim a As ThisAddIn = Host.WithPanes()
        Host.OnUi(Sub()
                      Dim rb As FS_FixAbbrev = Globals.Ribbons.FS_FixAbbrev
                      ' For each toggle and its pane, clicks show and hide the pane. Setting the
                      ' pane's Visible directly must also turn the toggle's Checked to match, so
                      ' the two stay in step both ways.
                      For Each pair In {Tuple.Create(rb.tglPubmed, a.TaskPanePubmed), Tuple.Create(rb.tglCiteManager, a.TaskPaneCiteManager), Tuple.Create(rb.tglRefMan, a.TaskPaneRefMan)}
                          pair.Item1.PerformClick()
                          Assert.True(pair.Item2.Visible)
                          pair.Item1.PerformClick()
                          Assert.False(pair.Item2.Visible)
                          pair.Item2.Visible = True
                          Assert.True(pair.Item1.Checked)
                          pair.Item2.Visible = False
                          Assert.False(pair.Item1.Checked)
                      Next
                      Dim oldPane = a.TaskPaneCiteManager
                      ' btnTPHere makes new panes: afterwards the Cite Manager pane is a different
                      ' object, the titles are set again, and the Ref Manager pane sits in the
                      ' active document's window.
                      rb.btnTPHere.PerformClick()
                      Assert.NotSame(oldPane, a.TaskPaneCiteManager)
                      Assert.Equal({"Pubmed", "Cite Manager", "Ref Manager"}, {a.TaskPanePubmed.Title, a.TaskPaneCiteManager.Title, a.TaskPaneRefMan.Title})
                      Assert.Same(Host.App.ActiveDocument.ActiveWindow, a.TaskPaneRefMan.Window)
                  End Sub)
    End Sub

    <Fact>
    Public Sub LoggedLinesShowInActivityLogFromErrorLogButton()
        Dim a As ThisAddIn = Host.WithPanes()
        Host.OnUi(Sub()
                      a.MyLog = "a note for the log"
                      Dim cm As CiteManager = a.TaskPaneCiteManager.Control
                      cm.tsbErrorLog.PerformClick()
                      Dim log As ActivityLog = a.formActivityLog
                      Assert.True(log.Visible)
                      Assert.Contains("a note for the log", log.tbLog.Text)
                      ' Closing the activity log only hides it. The form is not disposed, so a
                      ' later click on the log button can show the same one.
                      log.Close()
                      Assert.False(log.Visible)
                      Assert.False(log.IsDisposed)
                  End Sub)
    End Sub

End Class
