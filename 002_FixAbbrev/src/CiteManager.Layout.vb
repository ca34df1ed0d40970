' The Cite Manager pane's layout: every control field of CiteManager created, placed and captioned.
Partial Class CiteManager

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CiteManager))
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbMain = New System.Windows.Forms.TabControl()
        Me.tpDatabase = New System.Windows.Forms.TabPage()
        Me.tbTools = New System.Windows.Forms.TabPage()
        Me.tbOptions = New System.Windows.Forms.TabPage()
        Me.tlpCLB = New System.Windows.Forms.TableLayoutPanel()
        Me.tsDB = New System.Windows.Forms.ToolStrip()
        Me.tsDb2 = New System.Windows.Forms.ToolStrip()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbEditHeading = New System.Windows.Forms.TextBox()
        Me.lblHeadingUpdate = New System.Windows.Forms.Label()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbCLBSearch = New System.Windows.Forms.TextBox()
        Me.lblRemoveSearch = New System.Windows.Forms.Label()
        Me.clbDatabase = New FixAbbrev.CustomCheckedListBox()
        Me.CLBdatabaseMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.Msg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsTools = New System.Windows.Forms.ToolStrip()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblHead1 = New System.Windows.Forms.Label()
        Me.lblResourcesList = New System.Windows.Forms.Label()
        Me.lblCopyPath = New System.Windows.Forms.Label()
        Me.tglColor = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TreeView1 = New FixAbbrev.CustomTreeView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lbResources = New FixAbbrev.CustomListBox()
        Me.tsOptions = New System.Windows.Forms.ToolStrip()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbCitationFormat = New System.Windows.Forms.ComboBox()
        Me.lblDesignCitationFormat = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbImportFormat = New System.Windows.Forms.ComboBox()
        Me.lblExcecuteImportFormat = New System.Windows.Forms.Label()
        Me.lblDesignImportFormat = New System.Windows.Forms.Label()
        Me.lblTryAll = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbToFormat = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ebWebReqTimeOut = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbPDFDLTimeOut = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbPubmedWebString = New System.Windows.Forms.TextBox()
        Me.lblDefaultPubmedString = New System.Windows.Forms.Label()
        Me.lblSavePubmedString = New System.Windows.Forms.Label()
        Me.lblLoadPubmedWebString = New System.Windows.Forms.Label()
        Me.TimerFilterCLB = New System.Windows.Forms.Timer(Me.components)
        Me.TimerCiteManSizeChange = New System.Windows.Forms.Timer(Me.components)
        Me.TimerReEnableDragDrop = New System.Windows.Forms.Timer(Me.components)
        Me.TimerPubmed3perS = New System.Windows.Forms.Timer(Me.components)
        Me.tsbPMID = New System.Windows.Forms.ToolStripButton()
        Me.tsbUpdate = New System.Windows.Forms.ToolStripButton()
        Me.tsbAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsbLoad = New System.Windows.Forms.ToolStripButton()
        Me.tsbSave = New System.Windows.Forms.ToolStripButton()
        Me.tsbErrorLog = New System.Windows.Forms.ToolStripButton()
        Me.tsbFixes = New System.Windows.Forms.ToolStripButton()
        Me.tsbSortIndex = New System.Windows.Forms.ToolStripButton()
        Me.tsbSortAuthor = New System.Windows.Forms.ToolStripButton()
        Me.tsbSortYear = New System.Windows.Forms.ToolStripButton()
        Me.tsbSortYearAscending = New System.Windows.Forms.ToolStripButton()
        Me.tsbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbHeadings = New System.Windows.Forms.ToolStripButton()
        Me.tsbCheckPdfFiles = New System.Windows.Forms.ToolStripButton()
        Me.tsbRemoveIcons = New System.Windows.Forms.ToolStripButton()
        Me.tsbHideShowSearch = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.btnHighlight = New System.Windows.Forms.ToolStripButton()
        Me.btnRemoveHighlight = New System.Windows.Forms.ToolStripButton()
        Me.btnFixOneAbbrev = New System.Windows.Forms.ToolStripButton()
        Me.tsbListJournalNames = New System.Windows.Forms.ToolStripButton()
        Me.tsbFixJournaNames = New System.Windows.Forms.ToolStripButton()
        Me.tsbSaveReplace = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.tsbSaveSettings = New System.Windows.Forms.ToolStripButton()
        Me.tsbLoadSettings = New System.Windows.Forms.ToolStripButton()
        Me.tsbSettings = New System.Windows.Forms.ToolStripButton()
        Me.InsertInDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HighlightInDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FindThisReferenceInDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DocumentSelectionInDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectedFromDocumentSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DocumentOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BothToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckMarksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.GetInTaskpaneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyPDFPath = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateReferenceFromPubmedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartCheckingPDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopCheckingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectToMergeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MergeWithSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveSelectedHereToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteReferenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FromThisListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FromDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FromBothToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.DatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddBlankReferenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GetReferencesFromDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GetReferenceFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportListbetaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LinesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SingleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DoubleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()

        'tsDB
        Me.tsDB.Name = "tsDB"
        Me.tsDB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsDB.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbPMID, Me.tsbUpdate, Me.tsbAdd, Me.tsbLoad, Me.tsbSave, Me.tsbErrorLog, Me.tsbFixes})
        Me.tsbPMID.Name = "tsbPMID"
        Me.tsbPMID.Text = "Add from Pubmed"
        Me.tsbPMID.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbUpdate.Name = "tsbUpdate"
        Me.tsbUpdate.Text = "Update document"
        Me.tsbUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbAdd.Name = "tsbAdd"
        Me.tsbAdd.Text = "Add"
        Me.tsbAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbLoad.Name = "tsbLoad"
        Me.tsbLoad.Text = "Load"
        Me.tsbLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Text = "Save"
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbErrorLog.Name = "tsbErrorLog"
        Me.tsbErrorLog.Text = "Error log"
        Me.tsbErrorLog.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbFixes.Name = "tsbFixes"
        Me.tsbFixes.Text = "Fix fields"
        Me.tsbFixes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text

        'tsDb2
        Me.tsDb2.Name = "tsDb2"
        Me.tsDb2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsDb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbSortIndex, Me.tsbSortAuthor, Me.tsbSortYear, Me.tsbSortYearAscending, Me.tsbRefresh, Me.ToolStripSeparator4, Me.tsbHeadings, Me.tsbCheckPdfFiles, Me.tsbRemoveIcons, Me.tsbHideShowSearch, Me.ToolStripButton1})
        Me.tsbSortIndex.Name = "tsbSortIndex"
        Me.tsbSortIndex.Text = "Index"
        Me.tsbSortIndex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSortAuthor.Name = "tsbSortAuthor"
        Me.tsbSortAuthor.Text = "Author"
        Me.tsbSortAuthor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSortYear.Name = "tsbSortYear"
        Me.tsbSortYear.Text = "Year down"
        Me.tsbSortYear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSortYearAscending.Name = "tsbSortYearAscending"
        Me.tsbSortYearAscending.Text = "Year up"
        Me.tsbSortYearAscending.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbRefresh.Name = "tsbRefresh"
        Me.tsbRefresh.Text = "Refresh"
        Me.tsbRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.tsbHeadings.Name = "tsbHeadings"
        Me.tsbHeadings.Text = "Headings"
        Me.tsbHeadings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbCheckPdfFiles.Name = "tsbCheckPdfFiles"
        Me.tsbCheckPdfFiles.Text = "Check PDF"
        Me.tsbCheckPdfFiles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbRemoveIcons.Name = "tsbRemoveIcons"
        Me.tsbRemoveIcons.Text = "Remove icons"
        Me.tsbRemoveIcons.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbHideShowSearch.Name = "tsbHideShowSearch"
        Me.tsbHideShowSearch.Text = "Search"
        Me.tsbHideShowSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text

        'tsTools
        Me.tsTools.Name = "tsTools"
        Me.tsTools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnHighlight, Me.btnRemoveHighlight, Me.btnFixOneAbbrev, Me.tsbListJournalNames, Me.tsbFixJournaNames, Me.tsbSaveReplace, Me.ToolStripButton2, Me.ToolStripButton3, Me.ToolStripButton4, Me.ToolStripButton5})
        Me.btnHighlight.Name = "btnHighlight"
        Me.btnHighlight.Text = "Highlight"
        Me.btnHighlight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRemoveHighlight.Name = "btnRemoveHighlight"
        Me.btnRemoveHighlight.Text = "Remove highlight"
        Me.btnRemoveHighlight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnFixOneAbbrev.Name = "btnFixOneAbbrev"
        Me.btnFixOneAbbrev.Text = "Fix one abbreviation"
        Me.btnFixOneAbbrev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbListJournalNames.Name = "tsbListJournalNames"
        Me.tsbListJournalNames.Text = "Journal names file"
        Me.tsbListJournalNames.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbFixJournaNames.Name = "tsbFixJournaNames"
        Me.tsbFixJournaNames.Text = "Fix journal names"
        Me.tsbFixJournaNames.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSaveReplace.Name = "tsbSaveReplace"
        Me.tsbSaveReplace.Text = "tsbSaveReplace"
        Me.tsbSaveReplace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Text = "ToolStripButton2"
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Text = "ToolStripButton3"
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Text = "ToolStripButton4"
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Text = "ToolStripButton5"
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text

        'tsOptions
        Me.tsOptions.Name = "tsOptions"
        Me.tsOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbSaveSettings, Me.tsbLoadSettings, Me.tsbSettings})
        Me.tsbSaveSettings.Name = "tsbSaveSettings"
        Me.tsbSaveSettings.Text = "Save settings"
        Me.tsbSaveSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbLoadSettings.Name = "tsbLoadSettings"
        Me.tsbLoadSettings.Text = "Load settings"
        Me.tsbLoadSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSettings.Name = "tsbSettings"
        Me.tsbSettings.Text = "Edit settings"
        Me.tsbSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text

        'CLBdatabaseMenu
        Me.CLBdatabaseMenu.Name = "CLBdatabaseMenu"
        Me.CLBdatabaseMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertInDocumentToolStripMenuItem, Me.HighlightInDocumentToolStripMenuItem, Me.ClearSelectionToolStripMenuItem, Me.CheckMarksToolStripMenuItem, Me.ToolStripSeparator1, Me.GetInTaskpaneToolStripMenuItem, Me.CopyPDFPath, Me.UpdateReferenceFromPubmedToolStripMenuItem, Me.StartCheckingPDFToolStripMenuItem, Me.ToolStripSeparator2, Me.SelectToMergeToolStripMenuItem, Me.MergeWithSelectionToolStripMenuItem, Me.MoveSelectedHereToolStripMenuItem, Me.DeleteReferenceToolStripMenuItem, Me.ToolStripSeparator3, Me.DatabaseToolStripMenuItem, Me.AddBlankReferenceToolStripMenuItem, Me.GetReferencesFromDocumentToolStripMenuItem, Me.GetReferenceFileToolStripMenuItem, Me.ImportListbetaToolStripMenuItem, Me.LinesToolStripMenuItem})
        Me.InsertInDocumentToolStripMenuItem.Name = "InsertInDocumentToolStripMenuItem"
        Me.InsertInDocumentToolStripMenuItem.Text = "Insert in document (Ctrl+I)"
        Me.HighlightInDocumentToolStripMenuItem.Name = "HighlightInDocumentToolStripMenuItem"
        Me.HighlightInDocumentToolStripMenuItem.Text = "Highlight in document"
        Me.HighlightInDocumentToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FindThisReferenceInDocumentToolStripMenuItem, Me.DocumentSelectionInDatabaseToolStripMenuItem})
        Me.FindThisReferenceInDocumentToolStripMenuItem.Name = "FindThisReferenceInDocumentToolStripMenuItem"
        Me.FindThisReferenceInDocumentToolStripMenuItem.Text = "Find this reference in document (Ctrl+H)"
        Me.DocumentSelectionInDatabaseToolStripMenuItem.Name = "DocumentSelectionInDatabaseToolStripMenuItem"
        Me.DocumentSelectionInDatabaseToolStripMenuItem.Text = "Mark rows cited in the selection"
        Me.SelectedFromDocumentSelectionToolStripMenuItem.Name = "SelectedFromDocumentSelectionToolStripMenuItem"
        Me.SelectedFromDocumentSelectionToolStripMenuItem.Text = "From the selected fields"
        Me.ClearSelectionToolStripMenuItem.Name = "ClearSelectionToolStripMenuItem"
        Me.ClearSelectionToolStripMenuItem.Text = "Remove highlights and marks"
        Me.ClearSelectionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListOnlyToolStripMenuItem, Me.DocumentOnlyToolStripMenuItem, Me.BothToolStripMenuItem})
        Me.ListOnlyToolStripMenuItem.Name = "ListOnlyToolStripMenuItem"
        Me.ListOnlyToolStripMenuItem.Text = "List only"
        Me.DocumentOnlyToolStripMenuItem.Name = "DocumentOnlyToolStripMenuItem"
        Me.DocumentOnlyToolStripMenuItem.Text = "Document only"
        Me.BothToolStripMenuItem.Name = "BothToolStripMenuItem"
        Me.BothToolStripMenuItem.Text = "Both"
        Me.CheckMarksToolStripMenuItem.Name = "CheckMarksToolStripMenuItem"
        Me.CheckMarksToolStripMenuItem.Text = "Mark"
        Me.CheckMarksToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllToolStripMenuItem, Me.NoneToolStripMenuItem})
        Me.AllToolStripMenuItem.Name = "AllToolStripMenuItem"
        Me.AllToolStripMenuItem.Text = "All"
        Me.NoneToolStripMenuItem.Name = "NoneToolStripMenuItem"
        Me.NoneToolStripMenuItem.Text = "None"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.GetInTaskpaneToolStripMenuItem.Name = "GetInTaskpaneToolStripMenuItem"
        Me.GetInTaskpaneToolStripMenuItem.Text = "Show abstract in Pubmed pane"
        Me.CopyPDFPath.Name = "CopyPDFPath"
        Me.CopyPDFPath.Text = "Copy PDF path"
        Me.UpdateReferenceFromPubmedToolStripMenuItem.Name = "UpdateReferenceFromPubmedToolStripMenuItem"
        Me.UpdateReferenceFromPubmedToolStripMenuItem.Text = "Update reference from Pubmed"
        Me.StartCheckingPDFToolStripMenuItem.Name = "StartCheckingPDFToolStripMenuItem"
        Me.StartCheckingPDFToolStripMenuItem.Text = "Free PDF"
        Me.StartCheckingPDFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckAllToolStripMenuItem, Me.CheckToolStripMenuItem, Me.StopCheckingToolStripMenuItem})
        Me.CheckAllToolStripMenuItem.Name = "CheckAllToolStripMenuItem"
        Me.CheckAllToolStripMenuItem.Text = "Check all"
        Me.CheckToolStripMenuItem.Name = "CheckToolStripMenuItem"
        Me.CheckToolStripMenuItem.Text = "Check (Ctrl+Q)"
        Me.StopCheckingToolStripMenuItem.Name = "StopCheckingToolStripMenuItem"
        Me.StopCheckingToolStripMenuItem.Text = "Stop"
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.SelectToMergeToolStripMenuItem.Name = "SelectToMergeToolStripMenuItem"
        Me.SelectToMergeToolStripMenuItem.Text = "Select to merge"
        Me.MergeWithSelectionToolStripMenuItem.Name = "MergeWithSelectionToolStripMenuItem"
        Me.MergeWithSelectionToolStripMenuItem.Text = "Merge with selection"
        Me.MoveSelectedHereToolStripMenuItem.Name = "MoveSelectedHereToolStripMenuItem"
        Me.MoveSelectedHereToolStripMenuItem.Text = "Move marked rows here"
        Me.DeleteReferenceToolStripMenuItem.Name = "DeleteReferenceToolStripMenuItem"
        Me.DeleteReferenceToolStripMenuItem.Text = "Delete reference"
        Me.DeleteReferenceToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FromThisListToolStripMenuItem, Me.FromDocumentToolStripMenuItem, Me.FromBothToolStripMenuItem, Me.SelectedFromDocumentSelectionToolStripMenuItem})
        Me.FromThisListToolStripMenuItem.Name = "FromThisListToolStripMenuItem"
        Me.FromThisListToolStripMenuItem.Text = "From this list"
        Me.FromDocumentToolStripMenuItem.Name = "FromDocumentToolStripMenuItem"
        Me.FromDocumentToolStripMenuItem.Text = "From document"
        Me.FromBothToolStripMenuItem.Name = "FromBothToolStripMenuItem"
        Me.FromBothToolStripMenuItem.Text = "From both"
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.DatabaseToolStripMenuItem.Name = "DatabaseToolStripMenuItem"
        Me.DatabaseToolStripMenuItem.Text = "Database"
        Me.DatabaseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolStripMenuItem, Me.LoadToolStripMenuItem, Me.LoadFileToolStripMenuItem})
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Text = "Save"
        Me.LoadToolStripMenuItem.Name = "LoadToolStripMenuItem"
        Me.LoadToolStripMenuItem.Text = "Load"
        Me.LoadFileToolStripMenuItem.Name = "LoadFileToolStripMenuItem"
        Me.LoadFileToolStripMenuItem.Text = "Load file"
        Me.AddBlankReferenceToolStripMenuItem.Name = "AddBlankReferenceToolStripMenuItem"
        Me.AddBlankReferenceToolStripMenuItem.Text = "Add blank reference"
        Me.GetReferencesFromDocumentToolStripMenuItem.Name = "GetReferencesFromDocumentToolStripMenuItem"
        Me.GetReferencesFromDocumentToolStripMenuItem.Text = "Get references from document"
        Me.GetReferenceFileToolStripMenuItem.Name = "GetReferenceFileToolStripMenuItem"
        Me.GetReferenceFileToolStripMenuItem.Text = "Get reference file"
        Me.ImportListbetaToolStripMenuItem.Name = "ImportListbetaToolStripMenuItem"
        Me.ImportListbetaToolStripMenuItem.Text = "Import list"
        Me.LinesToolStripMenuItem.Name = "LinesToolStripMenuItem"
        Me.LinesToolStripMenuItem.Text = "Row height"
        Me.LinesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SingleToolStripMenuItem, Me.DoubleToolStripMenuItem, Me.VariableToolStripMenuItem})
        Me.SingleToolStripMenuItem.Name = "SingleToolStripMenuItem"
        Me.SingleToolStripMenuItem.Text = "Single"
        Me.DoubleToolStripMenuItem.Name = "DoubleToolStripMenuItem"
        Me.DoubleToolStripMenuItem.Text = "Double"
        Me.VariableToolStripMenuItem.Name = "VariableToolStripMenuItem"
        Me.VariableToolStripMenuItem.Text = "Variable"
        Me.InsertInDocumentToolStripMenuItem.ShortcutKeys = CType(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I, System.Windows.Forms.Keys)
        Me.FindThisReferenceInDocumentToolStripMenuItem.ShortcutKeys = CType(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H, System.Windows.Forms.Keys)
        Me.CheckToolStripMenuItem.ShortcutKeys = CType(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q, System.Windows.Forms.Keys)

        'TableLayoutPanel3
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel3.Controls.Add(Me.tbMain, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.StatusStrip1, 0, 1)

        'tbMain
        Me.tbMain.Name = "tbMain"
        Me.tbMain.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.tbMain.Size = New System.Drawing.Size(250, 400)
        Me.tbMain.TabPages.AddRange(New System.Windows.Forms.TabPage() {Me.tpDatabase, Me.tbTools, Me.tbOptions})

        'StatusStrip1
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusStrip1.Items.Add(Me.Msg)
        Me.Msg.Name = "Msg"
        Me.Msg.Text = ""

        'tpDatabase
        Me.tpDatabase.Name = "tpDatabase"
        Me.tpDatabase.Text = "Database"
        Me.tpDatabase.UseVisualStyleBackColor = True
        'tbTools
        Me.tbTools.Name = "tbTools"
        Me.tbTools.Text = "Tools"
        Me.tbTools.UseVisualStyleBackColor = True
        'tbOptions
        Me.tbOptions.Name = "tbOptions"
        Me.tbOptions.Text = "Options"
        Me.tbOptions.UseVisualStyleBackColor = True
        Me.tpDatabase.Controls.Add(Me.tlpCLB)

        'tlpCLB
        Me.tlpCLB.Name = "tlpCLB"
        Me.tlpCLB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCLB.ColumnCount = 1
        Me.tlpCLB.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpCLB.RowCount = 5
        Me.tlpCLB.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.tlpCLB.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.tlpCLB.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0!))
        Me.tlpCLB.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.tlpCLB.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpCLB.Controls.Add(Me.tsDB, 0, 0)
        Me.tlpCLB.Controls.Add(Me.tsDb2, 0, 1)
        Me.tlpCLB.Controls.Add(Me.TableLayoutPanel2, 0, 2)
        Me.tlpCLB.Controls.Add(Me.TableLayoutPanel5, 0, 3)
        Me.tlpCLB.Controls.Add(Me.clbDatabase, 0, 4)

        'TableLayoutPanel2
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel2.Controls.Add(Me.tbEditHeading, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblHeadingUpdate, 1, 0)

        Me.tbEditHeading.Name = "tbEditHeading"
        Me.tbEditHeading.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbEditHeading.Visible = False
        Me.lblHeadingUpdate.Name = "lblHeadingUpdate"
        Me.lblHeadingUpdate.Text = "Rename heading"
        Me.lblHeadingUpdate.AutoSize = True
        Me.lblHeadingUpdate.ForeColor = System.Drawing.Color.Blue
        Me.lblHeadingUpdate.Cursor = System.Windows.Forms.Cursors.Hand

        'TableLayoutPanel5
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel5.Controls.Add(Me.tbCLBSearch, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.lblRemoveSearch, 1, 0)

        Me.tbCLBSearch.Name = "tbCLBSearch"
        Me.tbCLBSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRemoveSearch.Name = "lblRemoveSearch"
        Me.lblRemoveSearch.Text = "Remove filter"
        Me.lblRemoveSearch.AutoSize = True
        Me.lblRemoveSearch.ForeColor = System.Drawing.Color.Blue
        Me.lblRemoveSearch.Cursor = System.Windows.Forms.Cursors.Hand

        'clbDatabase
        Me.clbDatabase.Name = "clbDatabase"
        Me.clbDatabase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.clbDatabase.AllowDrop = True
        Me.clbDatabase.ContextMenuStrip = Me.CLBdatabaseMenu
        Me.clbDatabase.HeadingFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.clbDatabase.CollapsedHeadingFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic)
        Me.clbDatabase.PDFIcon = CType(resources.GetObject("clbDatabase.PDFIcon"), System.Drawing.Icon)
        Me.clbDatabase.PMIDIcon = CType(resources.GetObject("clbDatabase.PMIDIcon"), System.Drawing.Icon)

        'tbTools
        Me.tbTools.Controls.Add(Me.Panel4)
        Me.tbTools.Controls.Add(Me.Panel2)
        Me.tbTools.Controls.Add(Me.Panel1)
        Me.tbTools.Controls.Add(Me.tsTools)
        Me.tsTools.Dock = System.Windows.Forms.DockStyle.Top

        'Panel1
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Height = 48
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblHead1, Me.tglColor, Me.lblResourcesList, Me.lblCopyPath})
        Me.lblHead1.Name = "lblHead1"
        Me.lblHead1.Text = "Resources"
        Me.lblHead1.AutoSize = True
        Me.lblHead1.Location = New System.Drawing.Point(3, 3)
        Me.tglColor.Name = "tglColor"
        Me.tglColor.Text = "Yellow"
        Me.tglColor.AutoSize = True
        Me.tglColor.Location = New System.Drawing.Point(150, 1)
        Me.lblResourcesList.Name = "lblResourcesList"
        Me.lblResourcesList.Text = "List resources"
        Me.lblResourcesList.AutoSize = True
        Me.lblResourcesList.ForeColor = System.Drawing.Color.Blue
        Me.lblResourcesList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblResourcesList.Location = New System.Drawing.Point(3, 26)
        Me.lblCopyPath.Name = "lblCopyPath"
        Me.lblCopyPath.Text = "Copy path"
        Me.lblCopyPath.AutoSize = True
        Me.lblCopyPath.ForeColor = System.Drawing.Color.Blue
        Me.lblCopyPath.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblCopyPath.Location = New System.Drawing.Point(120, 26)

        'Panel2
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Height = 200
        Me.Panel2.Controls.Add(Me.TreeView1)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill

        'Panel4
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Controls.Add(Me.lbResources)
        Me.Panel4.Controls.Add(Me.Panel3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Height = 20
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Resource files"
        Me.Label7.AutoSize = True
        Me.lbResources.Name = "lbResources"
        Me.lbResources.HeadingFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbResources.FolderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic)
        Me.lbResources.Dock = System.Windows.Forms.DockStyle.Fill

        'tbOptions
        Me.tbOptions.Controls.Add(Me.TableLayoutPanel4)
        Me.tbOptions.Controls.Add(Me.tsOptions)
        Me.tsOptions.Dock = System.Windows.Forms.DockStyle.Top

        'TableLayoutPanel4
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel4.RowCount = 13
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize, 0!))
        Me.TableLayoutPanel4.Controls.Add(Me.Label3, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.cmbCitationFormat, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.lblDesignCitationFormat, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.Label5, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.cmbImportFormat, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lblExcecuteImportFormat, 1, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.lblDesignImportFormat, 1, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.lblTryAll, 1, 5)
        Me.TableLayoutPanel4.Controls.Add(Me.Label1, 0, 6)
        Me.TableLayoutPanel4.Controls.Add(Me.cmbToFormat, 1, 6)
        Me.TableLayoutPanel4.Controls.Add(Me.Label4, 0, 7)
        Me.TableLayoutPanel4.Controls.Add(Me.ebWebReqTimeOut, 1, 7)
        Me.TableLayoutPanel4.Controls.Add(Me.Label2, 0, 8)
        Me.TableLayoutPanel4.Controls.Add(Me.tbPDFDLTimeOut, 1, 8)
        Me.TableLayoutPanel4.Controls.Add(Me.Label6, 0, 9)
        Me.TableLayoutPanel4.Controls.Add(Me.tbPubmedWebString, 1, 9)
        Me.TableLayoutPanel4.Controls.Add(Me.lblDefaultPubmedString, 1, 10)
        Me.TableLayoutPanel4.Controls.Add(Me.lblSavePubmedString, 1, 11)
        Me.TableLayoutPanel4.Controls.Add(Me.lblLoadPubmedWebString, 1, 12)

        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Citation style"
        Me.Label3.AutoSize = True
        Me.cmbCitationFormat.Name = "cmbCitationFormat"
        Me.cmbCitationFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbCitationFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblDesignCitationFormat.Name = "lblDesignCitationFormat"
        Me.lblDesignCitationFormat.Text = "Design citation style"
        Me.lblDesignCitationFormat.AutoSize = True
        Me.lblDesignCitationFormat.ForeColor = System.Drawing.Color.Blue
        Me.lblDesignCitationFormat.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Import format"
        Me.Label5.AutoSize = True
        Me.cmbImportFormat.Name = "cmbImportFormat"
        Me.cmbImportFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbImportFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblExcecuteImportFormat.Name = "lblExcecuteImportFormat"
        Me.lblExcecuteImportFormat.Text = "Execute import format"
        Me.lblExcecuteImportFormat.AutoSize = True
        Me.lblExcecuteImportFormat.ForeColor = System.Drawing.Color.Blue
        Me.lblExcecuteImportFormat.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblDesignImportFormat.Name = "lblDesignImportFormat"
        Me.lblDesignImportFormat.Text = "Design import format"
        Me.lblDesignImportFormat.AutoSize = True
        Me.lblDesignImportFormat.ForeColor = System.Drawing.Color.Blue
        Me.lblDesignImportFormat.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblTryAll.Name = "lblTryAll"
        Me.lblTryAll.Text = "Try all import formats"
        Me.lblTryAll.AutoSize = True
        Me.lblTryAll.ForeColor = System.Drawing.Color.Blue
        Me.lblTryAll.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "To format"
        Me.Label1.AutoSize = True
        Me.cmbToFormat.Name = "cmbToFormat"
        Me.cmbToFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbToFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToFormat.Items.AddRange(New Object() {"FS", "EN"})
        Me.cmbToFormat.SelectedIndex = 0
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Web time-out (ms)"
        Me.Label4.AutoSize = True
        Me.ebWebReqTimeOut.Name = "ebWebReqTimeOut"
        Me.ebWebReqTimeOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "PDF time-out (ms)"
        Me.Label2.AutoSize = True
        Me.tbPDFDLTimeOut.Name = "tbPDFDLTimeOut"
        Me.tbPDFDLTimeOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Pubmed web string"
        Me.Label6.AutoSize = True
        Me.tbPubmedWebString.Name = "tbPubmedWebString"
        Me.tbPubmedWebString.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDefaultPubmedString.Name = "lblDefaultPubmedString"
        Me.lblDefaultPubmedString.Text = "Default web string"
        Me.lblDefaultPubmedString.AutoSize = True
        Me.lblDefaultPubmedString.ForeColor = System.Drawing.Color.Blue
        Me.lblDefaultPubmedString.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSavePubmedString.Name = "lblSavePubmedString"
        Me.lblSavePubmedString.Text = "Save web string"
        Me.lblSavePubmedString.AutoSize = True
        Me.lblSavePubmedString.ForeColor = System.Drawing.Color.Blue
        Me.lblSavePubmedString.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblLoadPubmedWebString.Name = "lblLoadPubmedWebString"
        Me.lblLoadPubmedWebString.Text = "Load web string"
        Me.lblLoadPubmedWebString.AutoSize = True
        Me.lblLoadPubmedWebString.ForeColor = System.Drawing.Color.Blue
        Me.lblLoadPubmedWebString.Cursor = System.Windows.Forms.Cursors.Hand

        Me.TimerFilterCLB.Interval = 500
        Me.TimerCiteManSizeChange.Interval = 200
        Me.TimerReEnableDragDrop.Interval = 500
        Me.TimerPubmed3perS.Interval = 334

        'CiteManager
        Me.Controls.Add(Me.TableLayoutPanel3)
        Me.Name = "CiteManager"
        Me.Size = New System.Drawing.Size(255, 480)
    End Sub

End Class
