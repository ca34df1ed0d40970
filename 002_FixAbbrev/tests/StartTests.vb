' The host starts the add-in; the expiry check stays in force.
Public Class StartTests

    <Fact>
    Public Sub HostStartShowsExpiryDisablesRibbonAndLogs()
        ' Started runs the add-in's start-up. Once expired, the three pane toggles and btnTPHere
        ' are disabled, and the activity log records that the add-in has expired.
        Dim a As ThisAddIn = Host.Started()
        Host.OnUi(Sub()
                      Dim rb = Globals.Ribbons.FS_FixAbbrev
                      Assert.False(rb.tglPubmed.Enabled)
                      Assert.False(rb.tglCiteManager.Enabled)
                      Assert.False(rb.tglRefMan.Enabled)
                      Assert.False(rb.btnTPHere.Enabled)
                      Dim log As ActivityLog = a.formActivityLog
                      Assert.Contains("has expired", log.tbLog.Text)
                  End Sub)
    End Sub

End Class
