''' <summary>
''' The activity log: each line written to sMyLog is added to the log it shows. Closing the
''' window only hides it, so the log goes on and can be shown again.
''' </summary>
Public Class ActivityLog
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbLog As System.Windows.Forms.TextBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.tbLog = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'tbLog
        '
        Me.tbLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbLog.Multiline = True
        Me.tbLog.ReadOnly = True
        Me.tbLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbLog.Name = "tbLog"
        '
        'ActivityLog
        '
        Me.ClientSize = New System.Drawing.Size(400, 300)
        Me.Controls.Add(Me.tbLog)
        Me.Name = "ActivityLog"
        Me.Text = "Activity log"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Public WriteOnly Property sMyLog() As String
        Set(ByVal value As String)
            tbLog.AppendText(Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & value & vbCrLf)
        End Set
    End Property

    Private Sub ActivityLog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
