Partial Class CiteManager
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents CopyPDFPath As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertInDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HighlightInDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetInTaskpaneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateReferenceFromPubmedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectToMergeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MergeWithSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartCheckingPDFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindThisReferenceInDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteReferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromThisListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromBothToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddBlankReferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckMarksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StopCheckingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DocumentSelectionInDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectedFromDocumentSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetReferencesFromDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetReferenceFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportListbetaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblDesignCitationFormat As System.Windows.Forms.Label
    Friend WithEvents lblDesignImportFormat As System.Windows.Forms.Label
    Friend WithEvents cmbToFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblExcecuteImportFormat As System.Windows.Forms.Label
    Friend WithEvents cmbImportFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tsbErrorLog As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbFixes As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblTryAll As System.Windows.Forms.Label
End Class
