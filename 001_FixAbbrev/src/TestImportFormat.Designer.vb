<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestImportFormat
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
        Me.tlbOKCancel = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.tbSampleField = New System.Windows.Forms.TextBox
        Me.lblRefs = New System.Windows.Forms.Label
        Me.lblCitations = New System.Windows.Forms.Label
        Me.lblNextCit = New System.Windows.Forms.Label
        Me.lblPrevCit = New System.Windows.Forms.Label
        Me.lblTotalCits = New System.Windows.Forms.Label
        Me.lblPrevRef = New System.Windows.Forms.Label
        Me.lblNextRef = New System.Windows.Forms.Label
        Me.lblTotalRefs = New System.Windows.Forms.Label
        Me.lblFieldResult = New System.Windows.Forms.Label
        Me.tlbtoDelete = New System.Windows.Forms.TableLayoutPanel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.tlpRestartTest = New System.Windows.Forms.TableLayoutPanel
        Me.btnTest = New System.Windows.Forms.Button
        Me.btnRestart = New System.Windows.Forms.Button
        Me.tlbRefNav = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tlbCitNav = New System.Windows.Forms.TableLayoutPanel
        Me.tlbMaster = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel
        Me.tlbRegexResults = New System.Windows.Forms.TableLayoutPanel
        Me.tbRegexes = New System.Windows.Forms.TextBox
        Me.lbResults = New System.Windows.Forms.ListBox
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel
        Me.lblRemoveImportFormat = New System.Windows.Forms.Label
        Me.cmbImportFormat = New System.Windows.Forms.ComboBox
        Me.lblAddImportFormat = New System.Windows.Forms.Label
        Me.lblSaveImportFormat = New System.Windows.Forms.Label
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.tlbOKCancel.SuspendLayout()
        Me.tlbtoDelete.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.tlpRestartTest.SuspendLayout()
        Me.tlbRefNav.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.tlbCitNav.SuspendLayout()
        Me.tlbMaster.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.tlbRegexResults.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlbOKCancel
        '
        Me.tlbOKCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlbOKCancel.ColumnCount = 2
        Me.tlbOKCancel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlbOKCancel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlbOKCancel.Controls.Add(Me.OK_Button, 0, 0)
        Me.tlbOKCancel.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.tlbOKCancel.Location = New System.Drawing.Point(414, 378)
        Me.tlbOKCancel.Name = "tlbOKCancel"
        Me.tlbOKCancel.RowCount = 1
        Me.tlbOKCancel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlbOKCancel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.tlbOKCancel.Size = New System.Drawing.Size(146, 29)
        Me.tlbOKCancel.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'tbSampleField
        '
        Me.tbSampleField.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSampleField.Location = New System.Drawing.Point(3, 3)
        Me.tbSampleField.Multiline = True
        Me.tbSampleField.Name = "tbSampleField"
        Me.tbSampleField.Size = New System.Drawing.Size(547, 136)
        Me.tbSampleField.TabIndex = 1
        '
        'lblRefs
        '
        Me.lblRefs.AutoSize = True
        Me.lblRefs.Location = New System.Drawing.Point(30, 0)
        Me.lblRefs.Name = "lblRefs"
        Me.lblRefs.Size = New System.Drawing.Size(13, 13)
        Me.lblRefs.TabIndex = 9
        Me.lblRefs.Text = "0"
        '
        'lblCitations
        '
        Me.lblCitations.AutoSize = True
        Me.lblCitations.Location = New System.Drawing.Point(30, 0)
        Me.lblCitations.Name = "lblCitations"
        Me.lblCitations.Size = New System.Drawing.Size(13, 13)
        Me.lblCitations.TabIndex = 10
        Me.lblCitations.Text = "0"
        '
        'lblNextCit
        '
        Me.lblNextCit.AutoSize = True
        Me.lblNextCit.Location = New System.Drawing.Point(84, 0)
        Me.lblNextCit.Name = "lblNextCit"
        Me.lblNextCit.Size = New System.Drawing.Size(13, 13)
        Me.lblNextCit.TabIndex = 11
        Me.lblNextCit.Text = ">"
        '
        'lblPrevCit
        '
        Me.lblPrevCit.AutoSize = True
        Me.lblPrevCit.Location = New System.Drawing.Point(3, 0)
        Me.lblPrevCit.Name = "lblPrevCit"
        Me.lblPrevCit.Size = New System.Drawing.Size(13, 13)
        Me.lblPrevCit.TabIndex = 12
        Me.lblPrevCit.Text = "<"
        '
        'lblTotalCits
        '
        Me.lblTotalCits.AutoSize = True
        Me.lblTotalCits.Location = New System.Drawing.Point(57, 0)
        Me.lblTotalCits.Name = "lblTotalCits"
        Me.lblTotalCits.Size = New System.Drawing.Size(13, 13)
        Me.lblTotalCits.TabIndex = 13
        Me.lblTotalCits.Text = "0"
        '
        'lblPrevRef
        '
        Me.lblPrevRef.AutoSize = True
        Me.lblPrevRef.Location = New System.Drawing.Point(3, 0)
        Me.lblPrevRef.Name = "lblPrevRef"
        Me.lblPrevRef.Size = New System.Drawing.Size(13, 13)
        Me.lblPrevRef.TabIndex = 14
        Me.lblPrevRef.Text = "<"
        '
        'lblNextRef
        '
        Me.lblNextRef.AutoSize = True
        Me.lblNextRef.Location = New System.Drawing.Point(84, 0)
        Me.lblNextRef.Name = "lblNextRef"
        Me.lblNextRef.Size = New System.Drawing.Size(13, 13)
        Me.lblNextRef.TabIndex = 15
        Me.lblNextRef.Text = ">"
        '
        'lblTotalRefs
        '
        Me.lblTotalRefs.AutoSize = True
        Me.lblTotalRefs.Location = New System.Drawing.Point(57, 0)
        Me.lblTotalRefs.Name = "lblTotalRefs"
        Me.lblTotalRefs.Size = New System.Drawing.Size(13, 13)
        Me.lblTotalRefs.TabIndex = 16
        Me.lblTotalRefs.Text = "0"
        '
        'lblFieldResult
        '
        Me.lblFieldResult.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lblFieldResult.AutoSize = True
        Me.lblFieldResult.Location = New System.Drawing.Point(227, 401)
        Me.lblFieldResult.Name = "lblFieldResult"
        Me.lblFieldResult.Size = New System.Drawing.Size(16, 13)
        Me.lblFieldResult.TabIndex = 17
        Me.lblFieldResult.Text = "..."
        '
        'tlbtoDelete
        '
        Me.tlbtoDelete.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlbtoDelete.ColumnCount = 2
        Me.tlbtoDelete.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlbtoDelete.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlbtoDelete.Controls.Add(Me.Button1, 0, 0)
        Me.tlbtoDelete.Location = New System.Drawing.Point(0, 0)
        Me.tlbtoDelete.Name = "tlbtoDelete"
        Me.tlbtoDelete.RowCount = 1
        Me.tlbtoDelete.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlbtoDelete.Size = New System.Drawing.Size(200, 100)
        Me.tlbtoDelete.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button1.Location = New System.Drawing.Point(36, 46)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(27, 8)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(36, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(28, 8)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Cancel"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Button3, 0, 0)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'Button3
        '
        Me.Button3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button3.Location = New System.Drawing.Point(16, 38)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(67, 23)
        Me.Button3.TabIndex = 0
        Me.Button3.Text = "OK"
        '
        'Button4
        '
        Me.Button4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button4.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button4.Location = New System.Drawing.Point(36, 3)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(28, 8)
        Me.Button4.TabIndex = 1
        Me.Button4.Text = "Cancel"
        '
        'tlpRestartTest
        '
        Me.tlpRestartTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tlpRestartTest.ColumnCount = 2
        Me.tlpRestartTest.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRestartTest.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRestartTest.Controls.Add(Me.btnTest, 0, 0)
        Me.tlpRestartTest.Controls.Add(Me.btnRestart, 0, 0)
        Me.tlpRestartTest.Location = New System.Drawing.Point(7, 378)
        Me.tlpRestartTest.Name = "tlpRestartTest"
        Me.tlpRestartTest.RowCount = 1
        Me.tlpRestartTest.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRestartTest.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.tlpRestartTest.Size = New System.Drawing.Size(146, 29)
        Me.tlpRestartTest.TabIndex = 18
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(76, 3)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(67, 23)
        Me.btnTest.TabIndex = 9
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'btnRestart
        '
        Me.btnRestart.Location = New System.Drawing.Point(3, 3)
        Me.btnRestart.Name = "btnRestart"
        Me.btnRestart.Size = New System.Drawing.Size(67, 23)
        Me.btnRestart.TabIndex = 8
        Me.btnRestart.Text = "Restart"
        Me.btnRestart.UseVisualStyleBackColor = True
        '
        'tlbRefNav
        '
        Me.tlbRefNav.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.tlbRefNav.ColumnCount = 4
        Me.tlbRefNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbRefNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbRefNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbRefNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbRefNav.Controls.Add(Me.lblPrevRef, 0, 0)
        Me.tlbRefNav.Controls.Add(Me.lblRefs, 1, 0)
        Me.tlbRefNav.Controls.Add(Me.lblTotalRefs, 2, 0)
        Me.tlbRefNav.Controls.Add(Me.lblNextRef, 3, 0)
        Me.tlbRefNav.Location = New System.Drawing.Point(173, 380)
        Me.tlbRefNav.Name = "tlbRefNav"
        Me.tlbRefNav.RowCount = 1
        Me.tlbRefNav.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlbRefNav.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tlbRefNav.Size = New System.Drawing.Size(110, 18)
        Me.tlbRefNav.TabIndex = 19
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel6.ColumnCount = 4
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(13, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "<"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(1, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "0"
        '
        'tlbCitNav
        '
        Me.tlbCitNav.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.tlbCitNav.ColumnCount = 4
        Me.tlbCitNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbCitNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbCitNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbCitNav.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlbCitNav.Controls.Add(Me.lblPrevCit, 0, 0)
        Me.tlbCitNav.Controls.Add(Me.lblCitations, 1, 0)
        Me.tlbCitNav.Controls.Add(Me.lblTotalCits, 2, 0)
        Me.tlbCitNav.Controls.Add(Me.lblNextCit, 3, 0)
        Me.tlbCitNav.Location = New System.Drawing.Point(289, 380)
        Me.tlbCitNav.Name = "tlbCitNav"
        Me.tlbCitNav.RowCount = 1
        Me.tlbCitNav.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlbCitNav.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tlbCitNav.Size = New System.Drawing.Size(109, 18)
        Me.tlbCitNav.TabIndex = 20
        '
        'tlbMaster
        '
        Me.tlbMaster.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlbMaster.ColumnCount = 1
        Me.tlbMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlbMaster.Controls.Add(Me.tbSampleField, 0, 0)
        Me.tlbMaster.Controls.Add(Me.TableLayoutPanel7, 0, 1)
        Me.tlbMaster.Location = New System.Drawing.Point(7, 12)
        Me.tlbMaster.Name = "tlbMaster"
        Me.tlbMaster.RowCount = 2
        Me.tlbMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tlbMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.tlbMaster.Size = New System.Drawing.Size(553, 356)
        Me.tlbMaster.TabIndex = 21
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel7.ColumnCount = 1
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.tlbRegexResults, 0, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.TableLayoutPanel8, 0, 0)
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(3, 145)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 2
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(547, 208)
        Me.TableLayoutPanel7.TabIndex = 2
        '
        'tlbRegexResults
        '
        Me.tlbRegexResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlbRegexResults.ColumnCount = 2
        Me.tlbRegexResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tlbRegexResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.tlbRegexResults.Controls.Add(Me.tbRegexes, 0, 0)
        Me.tlbRegexResults.Controls.Add(Me.lbResults, 1, 0)
        Me.tlbRegexResults.Location = New System.Drawing.Point(3, 36)
        Me.tlbRegexResults.Name = "tlbRegexResults"
        Me.tlbRegexResults.RowCount = 1
        Me.tlbRegexResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlbRegexResults.Size = New System.Drawing.Size(541, 169)
        Me.tlbRegexResults.TabIndex = 22
        '
        'tbRegexes
        '
        Me.tbRegexes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbRegexes.Location = New System.Drawing.Point(3, 3)
        Me.tbRegexes.Multiline = True
        Me.tbRegexes.Name = "tbRegexes"
        Me.tbRegexes.Size = New System.Drawing.Size(210, 163)
        Me.tbRegexes.TabIndex = 4
        '
        'lbResults
        '
        Me.lbResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbResults.FormattingEnabled = True
        Me.lbResults.Location = New System.Drawing.Point(219, 3)
        Me.lbResults.Name = "lbResults"
        Me.lbResults.Size = New System.Drawing.Size(319, 160)
        Me.lbResults.TabIndex = 5
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel8.ColumnCount = 4
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.lblRemoveImportFormat, 3, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.cmbImportFormat, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.lblAddImportFormat, 1, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.lblSaveImportFormat, 2, 0)
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 1
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(541, 27)
        Me.TableLayoutPanel8.TabIndex = 23
        '
        'lblRemoveImportFormat
        '
        Me.lblRemoveImportFormat.AutoSize = True
        Me.lblRemoveImportFormat.Location = New System.Drawing.Point(484, 0)
        Me.lblRemoveImportFormat.Name = "lblRemoveImportFormat"
        Me.lblRemoveImportFormat.Size = New System.Drawing.Size(47, 13)
        Me.lblRemoveImportFormat.TabIndex = 51
        Me.lblRemoveImportFormat.Text = "Remove"
        '
        'cmbImportFormat
        '
        Me.cmbImportFormat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbImportFormat.FormattingEnabled = True
        Me.cmbImportFormat.Location = New System.Drawing.Point(3, 3)
        Me.cmbImportFormat.Name = "cmbImportFormat"
        Me.cmbImportFormat.Size = New System.Drawing.Size(355, 21)
        Me.cmbImportFormat.TabIndex = 47
        '
        'lblAddImportFormat
        '
        Me.lblAddImportFormat.AutoSize = True
        Me.lblAddImportFormat.Location = New System.Drawing.Point(364, 0)
        Me.lblAddImportFormat.Name = "lblAddImportFormat"
        Me.lblAddImportFormat.Size = New System.Drawing.Size(26, 13)
        Me.lblAddImportFormat.TabIndex = 48
        Me.lblAddImportFormat.Text = "Add"
        '
        'lblSaveImportFormat
        '
        Me.lblSaveImportFormat.AutoSize = True
        Me.lblSaveImportFormat.Location = New System.Drawing.Point(424, 0)
        Me.lblSaveImportFormat.Name = "lblSaveImportFormat"
        Me.lblSaveImportFormat.Size = New System.Drawing.Size(32, 13)
        Me.lblSaveImportFormat.TabIndex = 50
        Me.lblSaveImportFormat.Text = "Save"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Button5, 0, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(3, 3)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(67, 23)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "Test"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(3, 3)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(27, 8)
        Me.Button6.TabIndex = 8
        Me.Button6.Text = "Restart"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.Button7, 0, 0)
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(3, 3)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(67, 23)
        Me.Button7.TabIndex = 9
        Me.Button7.Text = "Test"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(3, 3)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(67, 23)
        Me.Button8.TabIndex = 8
        Me.Button8.Text = "Restart"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'TestImportFormat
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(572, 419)
        Me.Controls.Add(Me.tlbMaster)
        Me.Controls.Add(Me.tlbCitNav)
        Me.Controls.Add(Me.tlbRefNav)
        Me.Controls.Add(Me.tlpRestartTest)
        Me.Controls.Add(Me.lblFieldResult)
        Me.Controls.Add(Me.tlbOKCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TestImportFormat"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "TestImportFormat"
        Me.tlbOKCancel.ResumeLayout(False)
        Me.tlbtoDelete.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.tlpRestartTest.ResumeLayout(False)
        Me.tlbRefNav.ResumeLayout(False)
        Me.tlbRefNav.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.tlbCitNav.ResumeLayout(False)
        Me.tlbCitNav.PerformLayout()
        Me.tlbMaster.ResumeLayout(False)
        Me.tlbMaster.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.tlbRegexResults.ResumeLayout(False)
        Me.tlbRegexResults.PerformLayout()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlbOKCancel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents tbSampleField As System.Windows.Forms.TextBox
    Friend WithEvents lblRefs As System.Windows.Forms.Label
    Friend WithEvents lblCitations As System.Windows.Forms.Label
    Friend WithEvents lblNextCit As System.Windows.Forms.Label
    Friend WithEvents lblPrevCit As System.Windows.Forms.Label
    Friend WithEvents lblTotalCits As System.Windows.Forms.Label
    Friend WithEvents lblPrevRef As System.Windows.Forms.Label
    Friend WithEvents lblNextRef As System.Windows.Forms.Label
    Friend WithEvents lblTotalRefs As System.Windows.Forms.Label
    Friend WithEvents lblFieldResult As System.Windows.Forms.Label
    Friend WithEvents tlbtoDelete As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents tlpRestartTest As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents btnRestart As System.Windows.Forms.Button
    Friend WithEvents tlbRefNav As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tlbCitNav As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlbMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlbRegexResults As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tbRegexes As System.Windows.Forms.TextBox
    Friend WithEvents lbResults As System.Windows.Forms.ListBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents lblAddImportFormat As System.Windows.Forms.Label
    Friend WithEvents lblSaveImportFormat As System.Windows.Forms.Label
    Friend WithEvents lblRemoveImportFormat As System.Windows.Forms.Label
    Friend WithEvents cmbImportFormat As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
End Class
