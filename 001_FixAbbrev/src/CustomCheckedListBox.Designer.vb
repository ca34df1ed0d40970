<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomCheckedListBox
  Inherits System.Windows.Forms.ListBox

  'Component overrides dispose to clean up the component list.
  <DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso Not components Is Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer

  <DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.SuspendLayout()
    '
    'CustomCheckedListBox
    '
    Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
    Me.ResumeLayout(False)

  End Sub

End Class
