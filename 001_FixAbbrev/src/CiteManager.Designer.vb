Partial Class CiteManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents tsbSaveReplace As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbTools As System.Windows.Forms.TabPage
    Friend WithEvents lblCopyPath As System.Windows.Forms.Label
    Friend WithEvents lblResourcesList As System.Windows.Forms.Label
    Friend WithEvents tglColor As System.Windows.Forms.RadioButton
    Friend WithEvents tsTools As System.Windows.Forms.ToolStrip
    Friend WithEvents btnHighlight As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRemoveHighlight As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFixOneAbbrev As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbListJournalNames As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbFixJournaNames As System.Windows.Forms.ToolStripButton
    Friend WithEvents TreeView1 As CustomTreeView
    Friend WithEvents lbResources As CustomListBox
    Friend WithEvents tbOptions As System.Windows.Forms.TabPage
    Friend WithEvents ebWebReqTimeOut As System.Windows.Forms.TextBox
    Friend WithEvents cmbCitationFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tsOptions As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbSaveSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbLoadSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tpDatabase As System.Windows.Forms.TabPage
    Friend WithEvents tlpCLB As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents clbDatabase As CustomCheckedListBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tbEditHeading As System.Windows.Forms.TextBox
    Friend WithEvents lblHeadingUpdate As System.Windows.Forms.Label
    Friend WithEvents tsDb2 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbSortIndex As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSortAuthor As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSortYear As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSortYearAscending As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbHeadings As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCheckPdfFiles As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRemoveIcons As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsDB As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbPMID As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbMain As System.Windows.Forms.TabControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Msg As System.Windows.Forms.ToolStripStatusLabel

End Class
