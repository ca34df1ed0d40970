''' <summary>
''' Edits the Pubmed output templates: sList is the "/"-separated list, shown one template a line.
''' </summary>
Public Class FormatList
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbList As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.tbList = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tbList
        '
        Me.tbList.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tbList.Location = New System.Drawing.Point(8, 8)
        Me.tbList.Multiline = True
        Me.tbList.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbList.WordWrap = False
        Me.tbList.Size = New System.Drawing.Size(484, 220)
        Me.tbList.Name = "tbList"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(336, 236)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(417, 236)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Text = "Cancel"
        '
        'FormatList
        '
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(500, 268)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.tbList, Me.btnOK, Me.btnCancel})
        Me.Name = "FormatList"
        Me.Text = "Output templates (one a line)"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Public Property sList() As String
        Get
            ' Blank and whitespace-only lines are dropped before the join, so "a//b" set here
            ' reads back as "a/b".
            Return String.Join("/", tbList.Lines.Where(Function(s) s.Trim <> "").ToArray())
        End Get
        Set(ByVal value As String)
            tbList.Lines = value.Split("/"c)
        End Set
    End Property

End Class
