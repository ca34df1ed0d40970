Imports Microsoft.Office.Interop



Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

End Class
