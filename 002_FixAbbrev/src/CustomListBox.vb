' Owner-draws list rows by reading markers in each item's text. A leading <H> makes a heading
' drawn on light blue in HeadingFont. Text containing a colon is drawn on light gray in
' FolderFont. Any other text is cut to what follows its last backslash and drawn in the control
' Font, and only these plain rows show selection, as a light gray fill.
Imports System.ComponentModel

Public Class CustomListBox

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


#End Region

#Region "Exposed properties"

    Private _HeadingFont As System.Drawing.Font
    <Description("HeadingFont"), Category("FS")> Public Property HeadingFont() As System.Drawing.Font
        Get
            Return Me._HeadingFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            Me._HeadingFont = Value
        End Set
    End Property


    Private _FolderFont As System.Drawing.Font
    <Description("FolderFont"), Category("FS")> Public Property FolderFont() As System.Drawing.Font
        Get
            Return Me._FolderFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            Me._FolderFont = Value
        End Set
    End Property

#End Region


    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim txt As String
        Dim nType As Integer = 0
        Dim rect As Rectangle
        Dim nTop As Integer
        ' An empty list or index -1 draws a blank row in BackColor.
        If Me.Items.Count > 0 And e.Index > -1 Then
            txt = Me.GetItemText(Me.Items(e.Index))
        Else
            txt = ""
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(txt, "^<H>") = True Then
            nType = 1
            ' Every <H> in the text is removed, not only the leading one.
            txt = System.Text.RegularExpressions.Regex.Replace(txt, "<H>", "")
        ElseIf InStr(txt, ":") Then
            nType = 2
        Else
            ' Runs only when the text has no colon anywhere. The greedy first group reaches the
            ' last backslash, so docs\refs\file.txt shows as file.txt; text without a backslash is
            ' left unchanged.
            txt = System.Text.RegularExpressions.Regex.Replace(txt, ".*\\(.*)", "$1")
        End If
        nTop = e.Bounds.Top

        rect = e.Bounds

        Select Case nType
            Case 1
                'background for headings
                Using b As System.Drawing.SolidBrush = New SolidBrush(Color.LightBlue)
                    e.Graphics.FillRectangle(b, rect)
                End Using
            Case 2
                Using b As System.Drawing.SolidBrush = New SolidBrush(Color.LightGray)
                    e.Graphics.FillRectangle(b, rect)
                End Using
            Case Else
                Using b As System.Drawing.SolidBrush = New SolidBrush(Me.BackColor)
                    e.Graphics.FillRectangle(b, rect)
                End Using
        End Select
        ' bHeading holds the selected state, and only rows of type 0 paint it.
        Dim bHeading As Boolean = ((e.State And DrawItemState.Selected) = DrawItemState.Selected)
        If bHeading And nType = 0 Then
            Using b As System.Drawing.SolidBrush = New SolidBrush(Color.LightGray)
                e.Graphics.FillRectangle(b, rect)
            End Using
        End If
        Using brush As SolidBrush = New SolidBrush(Me.ForeColor)

            Dim myStringFormat As New System.Drawing.StringFormat
            myStringFormat.LineAlignment = StringAlignment.Center
            Select Case nType
                Case 1
                    With rect
                        ' Heading text is inset 3 pixels on each side; every type is centered
                        ' vertically.
                        .Inflate(-3, 0)
                        e.Graphics.DrawString(txt, HeadingFont, brush, rect, myStringFormat)
                    End With
                Case 2
                    With rect
                        .Inflate(0, 0)
                        e.Graphics.DrawString(txt, FolderFont, brush, rect, myStringFormat)
                    End With
                Case Else
                    With rect
                        .Inflate(0, 0)
                        e.Graphics.DrawString(txt, Font, brush, rect, myStringFormat)
                    End With
            End Select
        End Using
    End Sub

End Class
