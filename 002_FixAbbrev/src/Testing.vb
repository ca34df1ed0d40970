''' <summary>
''' Declares a public class with no members.
''' </summary>
Public Class Testing

End Class
