''' <summary>
''' A TreeView that adds nothing beyond the designer component container.
''' </summary>
Public Class CustomTreeView

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

End Class
