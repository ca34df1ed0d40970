<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Pubmed
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Pubmed))
        Me.tbDispMax = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rtbOutput = New System.Windows.Forms.RichTextBox()
        Me.nudFontSize = New System.Windows.Forms.NumericUpDown()
        Me.cmbOutput = New System.Windows.Forms.ComboBox()
        Me.btnEditFormatList = New System.Windows.Forms.Button()
        Me.tsbClipboard = New System.Windows.Forms.ToolStripButton()
        Me.tsbSelection = New System.Windows.Forms.ToolStripButton()
        Me.tsbHere = New System.Windows.Forms.ToolStripButton()
        Me.tsbDocument = New System.Windows.Forms.ToolStripButton()
        Me.tsbPubmed = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.lbl1stAuthor = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblAbstract = New System.Windows.Forms.Label()
        Me.lblYr = New System.Windows.Forms.Label()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblAuthors = New System.Windows.Forms.Label()
        Me.lblCV = New System.Windows.Forms.Label()
        Me.lblLine = New System.Windows.Forms.Label()
        Me.TableLayoutPanelPubmedLabels = New System.Windows.Forms.TableLayoutPanel()
        Me.lblClear = New System.Windows.Forms.Label()
        Me.lblPMID = New System.Windows.Forms.Label()
        Me.lblBold = New System.Windows.Forms.Label()
        Me.lblItalic = New System.Windows.Forms.Label()
        Me.tbSearchTerm = New FixAbbrev.CustomTextBox()
        Me.TimerPubmed3perS = New System.Windows.Forms.Timer(Me.components)
        CType(Me.nudFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsbPubmed.SuspendLayout()
        Me.TableLayoutPanelPubmedLabels.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbDispMax
        '
        Me.tbDispMax.Location = New System.Drawing.Point(45, 58)
        Me.tbDispMax.Name = "tbDispMax"
        Me.tbDispMax.Size = New System.Drawing.Size(33, 20)
        Me.tbDispMax.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 121)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Search Term"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Count"
        '
        'rtbOutput
        '
        Me.rtbOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbOutput.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbOutput.Location = New System.Drawing.Point(4, 218)
        Me.rtbOutput.Name = "rtbOutput"
        Me.rtbOutput.Size = New System.Drawing.Size(197, 498)
        Me.rtbOutput.TabIndex = 13
        Me.rtbOutput.Text = ""
        '
        'nudFontSize
        '
        Me.nudFontSize.Location = New System.Drawing.Point(109, 58)
        Me.nudFontSize.Name = "nudFontSize"
        Me.nudFontSize.Size = New System.Drawing.Size(38, 20)
        Me.nudFontSize.TabIndex = 23
        '
        'cmbOutput
        '
        Me.cmbOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOutput.FormattingEnabled = True
        Me.cmbOutput.Location = New System.Drawing.Point(6, 79)
        Me.cmbOutput.Name = "cmbOutput"
        Me.cmbOutput.Size = New System.Drawing.Size(195, 21)
        Me.cmbOutput.TabIndex = 24
        '
        'btnEditFormatList
        '
        Me.btnEditFormatList.FlatAppearance.BorderSize = 0
        Me.btnEditFormatList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditFormatList.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnEditFormatList.Location = New System.Drawing.Point(152, 63)
        Me.btnEditFormatList.Name = "btnEditFormatList"
        Me.btnEditFormatList.Size = New System.Drawing.Size(52, 23)
        Me.btnEditFormatList.TabIndex = 25
        Me.btnEditFormatList.Text = "Edit List"
        Me.btnEditFormatList.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnEditFormatList.UseVisualStyleBackColor = True
        '
        'tsbClipboard
        '
        Me.tsbClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClipboard.Image = CType(resources.GetObject("tsbClipboard.Image"), System.Drawing.Image)
        Me.tsbClipboard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClipboard.Name = "tsbClipboard"
        Me.tsbClipboard.Size = New System.Drawing.Size(28, 28)
        Me.tsbClipboard.Text = "Clipboard"
        Me.tsbClipboard.ToolTipText = "Use clipboard for search term"
        '
        'tsbSelection
        '
        Me.tsbSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSelection.Image = CType(resources.GetObject("tsbSelection.Image"), System.Drawing.Image)
        Me.tsbSelection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSelection.Name = "tsbSelection"
        Me.tsbSelection.Size = New System.Drawing.Size(28, 28)
        Me.tsbSelection.Text = "ToolStripButton2"
        Me.tsbSelection.ToolTipText = "Use selection for search term"
        '
        'tsbHere
        '
        Me.tsbHere.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHere.Image = CType(resources.GetObject("tsbHere.Image"), System.Drawing.Image)
        Me.tsbHere.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHere.Name = "tsbHere"
        Me.tsbHere.Size = New System.Drawing.Size(28, 28)
        Me.tsbHere.Text = "ToolStripButton3"
        Me.tsbHere.ToolTipText = "Results in taskpane"
        '
        'tsbDocument
        '
        Me.tsbDocument.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDocument.Image = CType(resources.GetObject("tsbDocument.Image"), System.Drawing.Image)
        Me.tsbDocument.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDocument.Name = "tsbDocument"
        Me.tsbDocument.Size = New System.Drawing.Size(28, 28)
        Me.tsbDocument.Text = "ToolStripButton4"
        Me.tsbDocument.ToolTipText = "Results in document"
        '
        'tsbPubmed
        '
        Me.tsbPubmed.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.tsbPubmed.Dock = System.Windows.Forms.DockStyle.None
        Me.tsbPubmed.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsbPubmed.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsbPubmed.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbClipboard, Me.tsbSelection, Me.tsbHere, Me.tsbDocument})
        Me.tsbPubmed.Location = New System.Drawing.Point(74, 103)
        Me.tsbPubmed.Name = "tsbPubmed"
        Me.tsbPubmed.Size = New System.Drawing.Size(115, 31)
        Me.tsbPubmed.TabIndex = 28
        Me.tsbPubmed.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 23)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 23)
        '
        'lbl1stAuthor
        '
        Me.lbl1stAuthor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl1stAuthor.AutoSize = True
        Me.lbl1stAuthor.Location = New System.Drawing.Point(3, 0)
        Me.lbl1stAuthor.Name = "lbl1stAuthor"
        Me.lbl1stAuthor.Size = New System.Drawing.Size(60, 13)
        Me.lbl1stAuthor.TabIndex = 29
        Me.lbl1stAuthor.Tag = "AU1"
        Me.lbl1stAuthor.Text = "1st Author"
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(135, 13)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(62, 13)
        Me.lblTitle.TabIndex = 30
        Me.lblTitle.Tag = "TI"
        Me.lblTitle.Text = "Title"
        '
        'lblAbstract
        '
        Me.lblAbstract.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAbstract.AutoSize = True
        Me.lblAbstract.Location = New System.Drawing.Point(135, 0)
        Me.lblAbstract.Name = "lblAbstract"
        Me.lblAbstract.Size = New System.Drawing.Size(62, 13)
        Me.lblAbstract.TabIndex = 31
        Me.lblAbstract.Tag = "AB"
        Me.lblAbstract.Text = "Abstract"
        '
        'lblYr
        '
        Me.lblYr.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblYr.AutoSize = True
        Me.lblYr.Location = New System.Drawing.Point(69, 13)
        Me.lblYr.Name = "lblYr"
        Me.lblYr.Size = New System.Drawing.Size(60, 13)
        Me.lblYr.TabIndex = 33
        Me.lblYr.Tag = "YR"
        Me.lblYr.Text = "Year"
        '
        'lblSource
        '
        Me.lblSource.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(3, 26)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(60, 13)
        Me.lblSource.TabIndex = 34
        Me.lblSource.Tag = "SO"
        Me.lblSource.Text = "Source"
        '
        'lblAuthors
        '
        Me.lblAuthors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAuthors.AutoSize = True
        Me.lblAuthors.Location = New System.Drawing.Point(69, 0)
        Me.lblAuthors.Name = "lblAuthors"
        Me.lblAuthors.Size = New System.Drawing.Size(60, 13)
        Me.lblAuthors.TabIndex = 35
        Me.lblAuthors.Tag = "AU"
        Me.lblAuthors.Text = "Authors"
        '
        'lblCV
        '
        Me.lblCV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCV.AutoSize = True
        Me.lblCV.Location = New System.Drawing.Point(135, 39)
        Me.lblCV.Name = "lblCV"
        Me.lblCV.Size = New System.Drawing.Size(62, 15)
        Me.lblCV.TabIndex = 36
        Me.lblCV.Tag = ""
        Me.lblCV.Text = "CV"
        '
        'lblLine
        '
        Me.lblLine.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLine.AutoSize = True
        Me.lblLine.Location = New System.Drawing.Point(69, 39)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(60, 15)
        Me.lblLine.TabIndex = 38
        Me.lblLine.Tag = "|"
        Me.lblLine.Text = "Line"
        '
        'TableLayoutPanelPubmedLabels
        '
        Me.TableLayoutPanelPubmedLabels.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanelPubmedLabels.ColumnCount = 3
        Me.TableLayoutPanelPubmedLabels.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelPubmedLabels.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelPubmedLabels.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblClear, 0, 3)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lbl1stAuthor, 0, 0)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblCV, 2, 3)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblLine, 1, 3)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblAuthors, 1, 0)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblAbstract, 2, 0)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblPMID, 0, 1)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblTitle, 2, 1)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblYr, 1, 1)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblSource, 0, 2)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblBold, 1, 2)
        Me.TableLayoutPanelPubmedLabels.Controls.Add(Me.lblItalic, 2, 2)
        Me.TableLayoutPanelPubmedLabels.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanelPubmedLabels.Name = "TableLayoutPanelPubmedLabels"
        Me.TableLayoutPanelPubmedLabels.RowCount = 4
        Me.TableLayoutPanelPubmedLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelPubmedLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelPubmedLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelPubmedLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelPubmedLabels.Size = New System.Drawing.Size(200, 54)
        Me.TableLayoutPanelPubmedLabels.TabIndex = 39
        '
        'lblClear
        '
        Me.lblClear.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClear.AutoSize = True
        Me.lblClear.Location = New System.Drawing.Point(3, 39)
        Me.lblClear.Name = "lblClear"
        Me.lblClear.Size = New System.Drawing.Size(60, 15)
        Me.lblClear.TabIndex = 41
        Me.lblClear.Tag = ""
        Me.lblClear.Text = "Clear"
        '
        'lblPMID
        '
        Me.lblPMID.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPMID.AutoSize = True
        Me.lblPMID.Location = New System.Drawing.Point(3, 13)
        Me.lblPMID.Name = "lblPMID"
        Me.lblPMID.Size = New System.Drawing.Size(60, 13)
        Me.lblPMID.TabIndex = 32
        Me.lblPMID.Tag = "PMID"
        Me.lblPMID.Text = "Pubmed ID"
        '
        'lblBold
        '
        Me.lblBold.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBold.AutoSize = True
        Me.lblBold.Location = New System.Drawing.Point(69, 26)
        Me.lblBold.Name = "lblBold"
        Me.lblBold.Size = New System.Drawing.Size(60, 13)
        Me.lblBold.TabIndex = 39
        Me.lblBold.Tag = "b"
        Me.lblBold.Text = "Bold"
        '
        'lblItalic
        '
        Me.lblItalic.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblItalic.AutoSize = True
        Me.lblItalic.Location = New System.Drawing.Point(135, 26)
        Me.lblItalic.Name = "lblItalic"
        Me.lblItalic.Size = New System.Drawing.Size(62, 13)
        Me.lblItalic.TabIndex = 40
        Me.lblItalic.Tag = "i"
        Me.lblItalic.Text = "Italic"
        '
        'tbSearchTerm
        '
        Me.tbSearchTerm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSearchTerm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbSearchTerm.Location = New System.Drawing.Point(3, 137)
        Me.tbSearchTerm.Multiline = True
        Me.tbSearchTerm.Name = "tbSearchTerm"
        Me.tbSearchTerm.Size = New System.Drawing.Size(198, 75)
        Me.tbSearchTerm.TabIndex = 8
        '
        'TimerPubmed3perS
        '
        Me.TimerPubmed3perS.Interval = 340
        '
        'Pubmed
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanelPubmedLabels)
        Me.Controls.Add(Me.tsbPubmed)
        Me.Controls.Add(Me.cmbOutput)
        Me.Controls.Add(Me.nudFontSize)
        Me.Controls.Add(Me.rtbOutput)
        Me.Controls.Add(Me.tbSearchTerm)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnEditFormatList)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbDispMax)
        Me.Name = "Pubmed"
        Me.Size = New System.Drawing.Size(207, 725)
        CType(Me.nudFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsbPubmed.ResumeLayout(False)
        Me.tsbPubmed.PerformLayout()
        Me.TableLayoutPanelPubmedLabels.ResumeLayout(False)
        Me.TableLayoutPanelPubmedLabels.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbDispMax As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rtbOutput As System.Windows.Forms.RichTextBox
    Friend WithEvents nudFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbOutput As System.Windows.Forms.ComboBox
    Friend WithEvents btnEditFormatList As System.Windows.Forms.Button
    Friend WithEvents tsbClipboard As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSelection As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbHere As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDocument As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPubmed As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbSearchTerm As FixAbbrev.CustomTextBox
    Friend WithEvents lbl1stAuthor As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblAbstract As System.Windows.Forms.Label
    Friend WithEvents lblYr As System.Windows.Forms.Label
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblAuthors As System.Windows.Forms.Label
    Friend WithEvents lblCV As System.Windows.Forms.Label
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanelPubmedLabels As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblBold As System.Windows.Forms.Label
    Friend WithEvents lblItalic As System.Windows.Forms.Label
    Friend WithEvents lblClear As System.Windows.Forms.Label
    Friend WithEvents lblPMID As System.Windows.Forms.Label
    Friend WithEvents TimerPubmed3perS As System.Windows.Forms.Timer

End Class
