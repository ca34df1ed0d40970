<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportReferenceList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbRefs = New System.Windows.Forms.TextBox()
        Me.btnToList = New System.Windows.Forms.Button()
        Me.tvRefs = New System.Windows.Forms.TreeView()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCheckPubmed = New System.Windows.Forms.Button()
        Me.cmbFindTerms = New System.Windows.Forms.ComboBox()
        Me.gb = New System.Windows.Forms.GroupBox()
        Me.rb4pt = New System.Windows.Forms.RadioButton()
        Me.rb3pt = New System.Windows.Forms.RadioButton()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmsImportList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImportDatabaseSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FixPDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerPubmed3perS = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.gb.SuspendLayout()
        Me.cmsImportList.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(1, 1)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(861, 458)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel2.Controls.Add(Me.tbRefs, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnToList, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.tvRefs, 2, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(855, 412)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'tbRefs
        '
        Me.tbRefs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbRefs.Location = New System.Drawing.Point(3, 3)
        Me.tbRefs.Multiline = True
        Me.tbRefs.Name = "tbRefs"
        Me.tbRefs.Size = New System.Drawing.Size(406, 406)
        Me.tbRefs.TabIndex = 0
        '
        'btnToList
        '
        Me.btnToList.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnToList.Location = New System.Drawing.Point(415, 194)
        Me.btnToList.Name = "btnToList"
        Me.btnToList.Size = New System.Drawing.Size(24, 23)
        Me.btnToList.TabIndex = 3
        Me.btnToList.Text = ">"
        Me.btnToList.UseVisualStyleBackColor = True
        '
        'tvRefs
        '
        Me.tvRefs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvRefs.CheckBoxes = True
        Me.tvRefs.Location = New System.Drawing.Point(445, 3)
        Me.tvRefs.Name = "tvRefs"
        Me.tvRefs.Size = New System.Drawing.Size(407, 406)
        Me.tvRefs.TabIndex = 2
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 8
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 81.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.btnCancel, 7, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnOK, 6, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnCheckPubmed, 5, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmbFindTerms, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.gb, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lblMessage, 0, 0)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 421)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(855, 34)
        Me.TableLayoutPanel3.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(777, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(697, 5)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(74, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "Accept"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCheckPubmed
        '
        Me.btnCheckPubmed.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCheckPubmed.Location = New System.Drawing.Point(617, 5)
        Me.btnCheckPubmed.Name = "btnCheckPubmed"
        Me.btnCheckPubmed.Size = New System.Drawing.Size(74, 23)
        Me.btnCheckPubmed.TabIndex = 2
        Me.btnCheckPubmed.Text = "Pubmed"
        Me.btnCheckPubmed.UseVisualStyleBackColor = True
        '
        'cmbFindTerms
        '
        Me.cmbFindTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFindTerms.FormattingEnabled = True
        Me.cmbFindTerms.Items.AddRange(New Object() {"JN|YR|VO|PG", "JN YR|VO|PG", "JN|YR|VOi|PG", "YR VO PG"})
        Me.cmbFindTerms.Location = New System.Drawing.Point(355, 6)
        Me.cmbFindTerms.Name = "cmbFindTerms"
        Me.cmbFindTerms.Size = New System.Drawing.Size(176, 21)
        Me.cmbFindTerms.TabIndex = 4
        Me.cmbFindTerms.Text = "JN|YR|VO|PG"
        '
        'gb
        '
        Me.gb.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gb.Controls.Add(Me.rb4pt)
        Me.gb.Controls.Add(Me.rb3pt)
        Me.gb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gb.Location = New System.Drawing.Point(170, 0)
        Me.gb.Margin = New System.Windows.Forms.Padding(0)
        Me.gb.Name = "gb"
        Me.gb.Size = New System.Drawing.Size(182, 34)
        Me.gb.TabIndex = 5
        Me.gb.TabStop = False
        '
        'rb4pt
        '
        Me.rb4pt.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rb4pt.AutoSize = True
        Me.rb4pt.Checked = True
        Me.rb4pt.Location = New System.Drawing.Point(56, 11)
        Me.rb4pt.Name = "rb4pt"
        Me.rb4pt.Size = New System.Drawing.Size(43, 17)
        Me.rb4pt.TabIndex = 1
        Me.rb4pt.TabStop = True
        Me.rb4pt.Text = "4-pt"
        Me.rb4pt.UseVisualStyleBackColor = True
        '
        'rb3pt
        '
        Me.rb3pt.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rb3pt.AutoSize = True
        Me.rb3pt.Location = New System.Drawing.Point(6, 11)
        Me.rb3pt.Name = "rb3pt"
        Me.rb3pt.Size = New System.Drawing.Size(43, 17)
        Me.rb3pt.TabIndex = 0
        Me.rb3pt.TabStop = True
        Me.rb3pt.Text = "3-pt"
        Me.rb3pt.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(3, 10)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(154, 13)
        Me.lblMessage.TabIndex = 6
        Me.lblMessage.Text = "..."
        '
        'cmsImportList
        '
        Me.cmsImportList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportDatabaseSelectionToolStripMenuItem, Me.FixPDFToolStripMenuItem})
        Me.cmsImportList.Name = "cmsImportList"
        Me.cmsImportList.Size = New System.Drawing.Size(211, 48)
        '
        'ImportDatabaseSelectionToolStripMenuItem
        '
        Me.ImportDatabaseSelectionToolStripMenuItem.Name = "ImportDatabaseSelectionToolStripMenuItem"
        Me.ImportDatabaseSelectionToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.ImportDatabaseSelectionToolStripMenuItem.Text = "Import database selection"
        '
        'FixPDFToolStripMenuItem
        '
        Me.FixPDFToolStripMenuItem.Name = "FixPDFToolStripMenuItem"
        Me.FixPDFToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.FixPDFToolStripMenuItem.Text = "Fix PDF"
        '
        'TimerPubmed3perS
        '
        Me.TimerPubmed3perS.Interval = 340
        '
        'ImportReferenceList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(861, 460)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ImportReferenceList"
        Me.Text = "ImportReferenceList"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.gb.ResumeLayout(False)
        Me.gb.PerformLayout()
        Me.cmsImportList.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tbRefs As System.Windows.Forms.TextBox
    Friend WithEvents tvRefs As System.Windows.Forms.TreeView
    Friend WithEvents btnToList As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnCheckPubmed As System.Windows.Forms.Button
    Friend WithEvents cmbFindTerms As System.Windows.Forms.ComboBox
    Friend WithEvents gb As System.Windows.Forms.GroupBox
    Friend WithEvents rb4pt As System.Windows.Forms.RadioButton
    Friend WithEvents rb3pt As System.Windows.Forms.RadioButton
    Friend WithEvents cmsImportList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ImportDatabaseSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FixPDFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents TimerPubmed3perS As System.Windows.Forms.Timer
End Class
