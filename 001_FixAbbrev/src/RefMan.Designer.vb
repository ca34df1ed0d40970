<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RefMan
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
        Me.ReferenceDetails = New System.Windows.Forms.TabControl
        Me.TabPageRefDetails = New System.Windows.Forms.TabPage
        Me.lblStudyName = New System.Windows.Forms.Label
        Me.lblAU1 = New System.Windows.Forms.Label
        Me.rtbHeadings = New System.Windows.Forms.RichTextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.rtbNotes = New System.Windows.Forms.RichTextBox
        Me.lblPMID = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.rtbFormatted = New System.Windows.Forms.RichTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.rtbAUs = New System.Windows.Forms.RichTextBox
        Me.rtbPG = New System.Windows.Forms.RichTextBox
        Me.rtbYR = New System.Windows.Forms.RichTextBox
        Me.rtbVO = New System.Windows.Forms.RichTextBox
        Me.rtbJN = New System.Windows.Forms.RichTextBox
        Me.rtbTI = New System.Windows.Forms.RichTextBox
        Me.rtbAU1 = New System.Windows.Forms.RichTextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TabPagePDF = New System.Windows.Forms.TabPage
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.lblFileName = New System.Windows.Forms.Label
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.lblClose = New System.Windows.Forms.Label
        Me.lblBack = New System.Windows.Forms.Label
        Me.lblForward = New System.Windows.Forms.Label
        Me.ReferenceDetails.SuspendLayout()
        Me.TabPageRefDetails.SuspendLayout()
        Me.TabPagePDF.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReferenceDetails
        '
        Me.ReferenceDetails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReferenceDetails.Controls.Add(Me.TabPageRefDetails)
        Me.ReferenceDetails.Controls.Add(Me.TabPagePDF)
        Me.ReferenceDetails.Location = New System.Drawing.Point(0, 3)
        Me.ReferenceDetails.Name = "ReferenceDetails"
        Me.ReferenceDetails.SelectedIndex = 0
        Me.ReferenceDetails.Size = New System.Drawing.Size(190, 703)
        Me.ReferenceDetails.TabIndex = 0
        '
        'TabPageRefDetails
        '
        Me.TabPageRefDetails.Controls.Add(Me.lblStudyName)
        Me.TabPageRefDetails.Controls.Add(Me.lblAU1)
        Me.TabPageRefDetails.Controls.Add(Me.rtbHeadings)
        Me.TabPageRefDetails.Controls.Add(Me.Label9)
        Me.TabPageRefDetails.Controls.Add(Me.Label10)
        Me.TabPageRefDetails.Controls.Add(Me.rtbNotes)
        Me.TabPageRefDetails.Controls.Add(Me.lblPMID)
        Me.TabPageRefDetails.Controls.Add(Me.Label8)
        Me.TabPageRefDetails.Controls.Add(Me.rtbFormatted)
        Me.TabPageRefDetails.Controls.Add(Me.Label7)
        Me.TabPageRefDetails.Controls.Add(Me.rtbAUs)
        Me.TabPageRefDetails.Controls.Add(Me.rtbPG)
        Me.TabPageRefDetails.Controls.Add(Me.rtbYR)
        Me.TabPageRefDetails.Controls.Add(Me.rtbVO)
        Me.TabPageRefDetails.Controls.Add(Me.rtbJN)
        Me.TabPageRefDetails.Controls.Add(Me.rtbTI)
        Me.TabPageRefDetails.Controls.Add(Me.rtbAU1)
        Me.TabPageRefDetails.Controls.Add(Me.Label6)
        Me.TabPageRefDetails.Controls.Add(Me.Label5)
        Me.TabPageRefDetails.Controls.Add(Me.Label4)
        Me.TabPageRefDetails.Controls.Add(Me.Label3)
        Me.TabPageRefDetails.Controls.Add(Me.Label2)
        Me.TabPageRefDetails.Location = New System.Drawing.Point(4, 22)
        Me.TabPageRefDetails.Name = "TabPageRefDetails"
        Me.TabPageRefDetails.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageRefDetails.Size = New System.Drawing.Size(182, 677)
        Me.TabPageRefDetails.TabIndex = 0
        Me.TabPageRefDetails.Text = "RefDetails"
        Me.TabPageRefDetails.UseVisualStyleBackColor = True
        '
        'lblStudyName
        '
        Me.lblStudyName.AutoSize = True
        Me.lblStudyName.Location = New System.Drawing.Point(3, 4)
        Me.lblStudyName.Name = "lblStudyName"
        Me.lblStudyName.Size = New System.Drawing.Size(16, 13)
        Me.lblStudyName.TabIndex = 62
        Me.lblStudyName.Text = "..."
        '
        'lblAU1
        '
        Me.lblAU1.AutoSize = True
        Me.lblAU1.Location = New System.Drawing.Point(4, 25)
        Me.lblAU1.Name = "lblAU1"
        Me.lblAU1.Size = New System.Drawing.Size(55, 13)
        Me.lblAU1.TabIndex = 61
        Me.lblAU1.Text = "1st Author"
        '
        'rtbHeadings
        '
        Me.rtbHeadings.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbHeadings.Location = New System.Drawing.Point(2, 489)
        Me.rtbHeadings.Name = "rtbHeadings"
        Me.rtbHeadings.Size = New System.Drawing.Size(181, 19)
        Me.rtbHeadings.TabIndex = 49
        Me.rtbHeadings.Text = ""
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(1, 473)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(47, 13)
        Me.Label9.TabIndex = 60
        Me.Label9.Text = "Heading"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(0, 511)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(35, 13)
        Me.Label10.TabIndex = 59
        Me.Label10.Text = "Notes"
        '
        'rtbNotes
        '
        Me.rtbNotes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbNotes.Location = New System.Drawing.Point(2, 527)
        Me.rtbNotes.Name = "rtbNotes"
        Me.rtbNotes.Size = New System.Drawing.Size(181, 150)
        Me.rtbNotes.TabIndex = 50
        Me.rtbNotes.Text = ""
        '
        'lblPMID
        '
        Me.lblPMID.AutoSize = True
        Me.lblPMID.Location = New System.Drawing.Point(119, 4)
        Me.lblPMID.Name = "lblPMID"
        Me.lblPMID.Size = New System.Drawing.Size(19, 13)
        Me.lblPMID.TabIndex = 58
        Me.lblPMID.Text = "...."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(1, 346)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 13)
        Me.Label8.TabIndex = 57
        Me.Label8.Text = "Formatted Ref"
        '
        'rtbFormatted
        '
        Me.rtbFormatted.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbFormatted.Location = New System.Drawing.Point(2, 362)
        Me.rtbFormatted.Name = "rtbFormatted"
        Me.rtbFormatted.Size = New System.Drawing.Size(181, 104)
        Me.rtbFormatted.TabIndex = 48
        Me.rtbFormatted.Text = ""
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(76, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 13)
        Me.Label7.TabIndex = 56
        Me.Label7.Text = "Authors List"
        '
        'rtbAUs
        '
        Me.rtbAUs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbAUs.Location = New System.Drawing.Point(79, 42)
        Me.rtbAUs.Name = "rtbAUs"
        Me.rtbAUs.Size = New System.Drawing.Size(103, 131)
        Me.rtbAUs.TabIndex = 42
        Me.rtbAUs.Text = ""
        '
        'rtbPG
        '
        Me.rtbPG.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbPG.Location = New System.Drawing.Point(3, 84)
        Me.rtbPG.Name = "rtbPG"
        Me.rtbPG.Size = New System.Drawing.Size(71, 20)
        Me.rtbPG.TabIndex = 43
        Me.rtbPG.Text = ""
        '
        'rtbYR
        '
        Me.rtbYR.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbYR.Location = New System.Drawing.Point(3, 123)
        Me.rtbYR.Name = "rtbYR"
        Me.rtbYR.Size = New System.Drawing.Size(71, 20)
        Me.rtbYR.TabIndex = 44
        Me.rtbYR.Text = ""
        '
        'rtbVO
        '
        Me.rtbVO.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbVO.Location = New System.Drawing.Point(2, 311)
        Me.rtbVO.Name = "rtbVO"
        Me.rtbVO.Size = New System.Drawing.Size(181, 32)
        Me.rtbVO.TabIndex = 47
        Me.rtbVO.Text = ""
        '
        'rtbJN
        '
        Me.rtbJN.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbJN.Location = New System.Drawing.Point(2, 259)
        Me.rtbJN.Name = "rtbJN"
        Me.rtbJN.Size = New System.Drawing.Size(181, 32)
        Me.rtbJN.TabIndex = 46
        Me.rtbJN.Text = ""
        '
        'rtbTI
        '
        Me.rtbTI.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbTI.Location = New System.Drawing.Point(2, 189)
        Me.rtbTI.Name = "rtbTI"
        Me.rtbTI.Size = New System.Drawing.Size(181, 48)
        Me.rtbTI.TabIndex = 45
        Me.rtbTI.Text = ""
        '
        'rtbAU1
        '
        Me.rtbAU1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbAU1.Location = New System.Drawing.Point(3, 42)
        Me.rtbAU1.Name = "rtbAU1"
        Me.rtbAU1.Size = New System.Drawing.Size(71, 21)
        Me.rtbAU1.TabIndex = 41
        Me.rtbAU1.Text = ""
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(2, 66)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(57, 13)
        Me.Label6.TabIndex = 55
        Me.Label6.Text = "Page Num"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(2, 107)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 54
        Me.Label5.Text = "Year"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 295)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(143, 13)
        Me.Label4.TabIndex = 53
        Me.Label4.Text = "Volume / Conference Details"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 243)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 52
        Me.Label3.Text = "Abbreviated JN"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 173)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 13)
        Me.Label2.TabIndex = 51
        Me.Label2.Text = "Title"
        '
        'TabPagePDF
        '
        Me.TabPagePDF.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPagePDF.Location = New System.Drawing.Point(4, 22)
        Me.TabPagePDF.Name = "TabPagePDF"
        Me.TabPagePDF.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPagePDF.Size = New System.Drawing.Size(182, 677)
        Me.TabPagePDF.TabIndex = 1
        Me.TabPagePDF.Text = "PDF"
        Me.TabPagePDF.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.WebBrowser1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFileName, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(-4, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(190, 678)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(3, 39)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(184, 636)
        Me.WebBrowser1.TabIndex = 0
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(3, 18)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(16, 13)
        Me.lblFileName.TabIndex = 2
        Me.lblFileName.Text = "..."
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.lblClose, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblBack, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblForward, 2, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(184, 12)
        Me.TableLayoutPanel2.TabIndex = 3
        '
        'lblClose
        '
        Me.lblClose.AutoSize = True
        Me.lblClose.Location = New System.Drawing.Point(3, 0)
        Me.lblClose.Name = "lblClose"
        Me.lblClose.Size = New System.Drawing.Size(57, 12)
        Me.lblClose.TabIndex = 1
        Me.lblClose.Text = "Close PDF"
        '
        'lblBack
        '
        Me.lblBack.AutoSize = True
        Me.lblBack.Location = New System.Drawing.Point(83, 0)
        Me.lblBack.Name = "lblBack"
        Me.lblBack.Size = New System.Drawing.Size(13, 12)
        Me.lblBack.TabIndex = 2
        Me.lblBack.Text = "<"
        '
        'lblForward
        '
        Me.lblForward.AutoSize = True
        Me.lblForward.Location = New System.Drawing.Point(103, 0)
        Me.lblForward.Name = "lblForward"
        Me.lblForward.Size = New System.Drawing.Size(13, 12)
        Me.lblForward.TabIndex = 3
        Me.lblForward.Text = ">"
        '
        'RefMan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ReferenceDetails)
        Me.Name = "RefMan"
        Me.Size = New System.Drawing.Size(190, 706)
        Me.ReferenceDetails.ResumeLayout(False)
        Me.TabPageRefDetails.ResumeLayout(False)
        Me.TabPageRefDetails.PerformLayout()
        Me.TabPagePDF.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReferenceDetails As System.Windows.Forms.TabControl
    Friend WithEvents TabPageRefDetails As System.Windows.Forms.TabPage
    Friend WithEvents lblStudyName As System.Windows.Forms.Label
    Friend WithEvents lblAU1 As System.Windows.Forms.Label
    Friend WithEvents rtbHeadings As System.Windows.Forms.RichTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents rtbNotes As System.Windows.Forms.RichTextBox
    Friend WithEvents lblPMID As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents rtbFormatted As System.Windows.Forms.RichTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents rtbAUs As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbPG As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbYR As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbVO As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbJN As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbTI As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbAU1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabPagePDF As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblClose As System.Windows.Forms.Label
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblBack As System.Windows.Forms.Label
    Friend WithEvents lblForward As System.Windows.Forms.Label

End Class
