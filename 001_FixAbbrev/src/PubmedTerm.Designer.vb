<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PubmedTerm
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
        Me.tbSearchTerm = New System.Windows.Forms.TextBox
        Me.tbDispMax = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cmbOutput = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'tbSearchTerm
        '
        Me.tbSearchTerm.Location = New System.Drawing.Point(84, 31)
        Me.tbSearchTerm.Multiline = True
        Me.tbSearchTerm.Name = "tbSearchTerm"
        Me.tbSearchTerm.Size = New System.Drawing.Size(305, 92)
        Me.tbSearchTerm.TabIndex = 0
        '
        'tbDispMax
        '
        Me.tbDispMax.Location = New System.Drawing.Point(104, 129)
        Me.tbDispMax.Name = "tbDispMax"
        Me.tbDispMax.Size = New System.Drawing.Size(67, 20)
        Me.tbDispMax.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Search Term"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 129)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Number of Refs"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(178, 130)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(260, 130)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cmbOutput
        '
        Me.cmbOutput.FormattingEnabled = True
        Me.cmbOutput.Items.AddRange(New Object() {"DocSum", "Abstract", "Brief", "AbstractPlus", "Citation"})
        Me.cmbOutput.Location = New System.Drawing.Point(84, 4)
        Me.cmbOutput.Name = "cmbOutput"
        Me.cmbOutput.Size = New System.Drawing.Size(121, 21)
        Me.cmbOutput.TabIndex = 6
        '
        'PubmedTerm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 163)
        Me.Controls.Add(Me.cmbOutput)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbDispMax)
        Me.Controls.Add(Me.tbSearchTerm)
        Me.Name = "PubmedTerm"
        Me.Text = "PubmedTerm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbSearchTerm As System.Windows.Forms.TextBox
    Friend WithEvents tbDispMax As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbOutput As System.Windows.Forms.ComboBox
End Class
