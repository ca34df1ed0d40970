Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Listbox enhanced to allow per-items checking, and property get/set for them
''' </summary>
''' <remarks></remarks>
Public Class CustomCheckedListBox

  Public SortMethod As Byte
  ''' <summary>
  ''' Each item string starts with an 8-character header. Character n (1-based) holds property n
  ''' as a character code, and the displayed text starts at character 9. These constants are those
  ''' positions.
  ''' </summary>
  Private Const pHighlight As Byte = 4
  Private Const pPMID As Byte = 3
  Private Const pNotHeading As Byte = 1
  Private Const pPDF As Byte = 2
  Private Const pMarkSelection As Byte = 5
  Private Const pHeadingCollapse As Byte = 6
  ''' <summary>
  ''' Default header: property 1 (pNotHeading) is 1 and all others are 0, so the item draws as a
  ''' plain, unhighlighted entry.
  ''' </summary>
  Private Const c10000000 As String = ChrW(1) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0)
  Private Const cToMergeColor As Byte = 6
  Private enc As New System.Text.ASCIIEncoding

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' The property slots under the names the Cite Manager reads them by.
  ''' </summary>
  Public Enum DataIndex As Byte
    HasCode = pNotHeading
    IsHighlighted = pPMID
    HighlightColorIndex = pHighlight
    StartingMerge = pHeadingCollapse
  End Enum
  Public HeadingsOn As Boolean
  Public IconsOn As Boolean

  Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    MyBase.OnPaint(e)
  End Sub

  <Category("FS"), Description("HeadingFont")> _
  Public Property HeadingFont() As Font

  <Category("FS"), Description("HeadingFont")> _
  Public Property CollapsedHeadingFont() As Font

  <Category("FS"), Description("PDFIcon")> _
  Public Property PDFIcon() As Icon

  ''' <summary>
  ''' 0 or 1 gives one font height per entry and 2 gives two. Above 2, each entry is sized to its
  ''' wrapped text. Any value above 1 also draws a dotted border.
  ''' </summary>
  <Category("FS"), Description("Multiline")> _
  Public Property Lines() As Byte

  <Category("FS"), Description("PMIDIcon")> _
  Public Property PMIDIcon() As Icon

  <Category("FS"), Description("HoldRefresh")> _
  Public Property bHoldRefresh() As Boolean

  <Category("FS"), Description("IconPressedCode")> _
  Public Property nIconPressedCode() As Integer

  Private _rectLast As Rectangle

  Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
    'This event occurs when the user drags items over this listbox
    'Draws a line (or a rectangle with ctrl pressed) where the items would drop, erasing the previous one
    Dim pntScreen As Point
    Dim pntClient As Point
    Dim g As Graphics
    Dim colorToDrag As Color
    Dim rectCurrent As Rectangle
    Dim nIndexHit As Integer

    ''Set screen point to mouse coordinates
    pntScreen = New Point(drgevent.X, drgevent.Y)
    ''Convert from screen coordinates to coordinates within this listbox
    pntClient = Me.PointToClient(pntScreen)
    ''Solve  which list item is being pointed to
    nIndexHit = Me.IndexFromPoint(pntClient)
    ' Outside any row nothing is drawn, and the previous marker stays on screen.
    If nIndexHit <> ListBox.NoMatches Then
      ''Use the index just obtained to identify the rectangle coordinates within the list for that item
      rectCurrent = GetItemRectangle(nIndexHit)
      ''Adjust rectangle height by 2 
      '(to remove some distortion on screen, item rectangle size is 1 pixel taller than drawitem rectangle size)
      rectCurrent.Height = rectCurrent.Height - 2
      If (Control.ModifierKeys And Keys.Control) = 0 Then
        ''Adjust the rectangle dimensions to make it rather small if the ctrl key is not pressed
        rectCurrent = New Rectangle(0, rectCurrent.Y, Me.Bounds.Width, 1)
      End If
      colorToDrag = Color.Brown
      g = Me.CreateGraphics

      ' A zero height means no marker has been drawn yet, so nothing is erased. The marker is
      ' redrawn only when the hovered row changes, so pressing Ctrl over the same row does not
      ' switch from line to rectangle.
      If _rectLast.Height = 0 Then
        ''First time draw dragging rectangle is drawn, sets the level var to current, does not yet attempt to erase previous rectangle
        g.DrawRectangle(New Pen(colorToDrag, 1.0!), rectCurrent)
        _rectLast = rectCurrent
      ElseIf _rectLast.Y <> rectCurrent.Y Then
        ''Subsequent time tries to erase previous rectangle and draw the current one
        g.DrawRectangle(New Pen(Me.BackColor, 1.0!), _rectLast)
        g.DrawRectangle(New Pen(colorToDrag, 1.0!), rectCurrent)
        _rectLast = rectCurrent
      End If
    End If

    'Do what OnDragOver does in the parent class
    MyBase.OnDragOver(drgevent)
  End Sub
  Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
    'This event occurs when the user drops items into this listbox from any listbox
    'Clears the rectangle drawn near drop spot supposed to help visualization of where items would drop
    Dim g As Graphics = Me.CreateGraphics
    ' _rectLast keeps its value after the drop, so the next drag starts on the erase-and-redraw
    ' path.
    g.DrawRectangle(New Pen(Me.BackColor, 1.0!), _rectLast)
    'Do what OnDragDrop does in the parent class
    MyBase.OnDragDrop(drgevent)
  End Sub

  ''' <summary>
  ''' Before the MouseDown handlers run, nIconPressedCode tells where the press is: 1 on the PDF
  ''' icon drawn for the row, 2 on its PMID icon, 0 elsewhere. The icons stand where OnDrawItem
  ''' draws them.
  ''' </summary>
  Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    nIconPressedCode = 0
    Dim index As Integer = Me.IndexFromPoint(e.Location)
    If index > -1 Then
      Dim rect As Rectangle = Me.GetItemRectangle(index)
      Dim nPDF As Byte = Me.GetProperty(index, pPDF)
      Dim nPMID As Byte = Me.GetProperty(index, pPMID)
      Dim xPDF As Integer = rect.X + rect.Width - 11
      Dim ptPDF, ptPMID As Point
      If Me.Lines = 2 OrElse (Me.Lines > 2 AndAlso rect.Height > MyBase.FontHeight) Then
        ptPDF = New Point(xPDF, rect.Top + MyBase.FontHeight)
        ptPMID = New Point(xPDF, rect.Top + 4)
      Else
        ptPDF = New Point(xPDF, rect.Top + 2)
        ptPMID = New Point(If(nPDF, xPDF - 9, xPDF + 3), rect.Top + 2)
      End If
      If nPDF AndAlso Not IsNothing(PDFIcon) AndAlso New Rectangle(ptPDF, PDFIcon.Size).Contains(e.Location) Then
        nIconPressedCode = 1
      ElseIf nPMID AndAlso Not IsNothing(PMIDIcon) AndAlso New Rectangle(ptPMID, PMIDIcon.Size).Contains(e.Location) Then
        nIconPressedCode = 2
      End If
    End If
    MyBase.OnMouseDown(e)
  End Sub

  Public Function GetText(ByVal nIndex As Integer) As String
    'Returns the text from within the list item
    'Item text includes an index followed by the text that is returned.
    'The index nor the text can contain a vbNullChar.
    'Since these lists are auto generated by structured data from within the doc property
    'controls, the index will always be numbered sequentially, so the index is missing in and identical to
    'a list of descriptions for label controls
    Dim s As String = ""

    Try
      ' An item of 8 or fewer characters, or a failed lookup, returns "".
      If Len(Items.Item(nIndex)) > 8 Then
        s = Mid(Items.Item(nIndex), 9, Len(Items.Item(nIndex)) - 8)
      End If
    Catch exCollection As Exception

    End Try
    Return s
  End Function

  Public Sub SetText(ByVal nIndex As Integer, ByRef sText As String)
    'Sets the text within the list item, characters after the index as described in GetText
    If nIndex > -1 Then
      If Len(Items.Item(nIndex)) > 8 Then
        'If length is less than 8, must be a vbNullChar entry with no text. 
        'Only text to that is beyond the index, which occupies the first 8 positions (positions 0-7)
        Items.Item(nIndex) = Mid(Items.Item(nIndex), 1, 8) & sText
      Else
        ' An item of 8 or fewer characters gets the default header, so any property values it
        ' held are replaced by the defaults.
        Items.Item(nIndex) = c10000000 & sText
      End If
    End If
  End Sub

  Public Function GetProperty(ByVal nIndex As Integer, ByVal nProp As Integer) As Byte
    'Gets the custom property indicated from the data, 
    'Item data includes an index followed by ChrW(x) values for nProp-1 positions after the index.
    'string field location is absolute and cannot be nullified, so it is used inined of binary field
    Dim b As Byte = 0
    ' Any failure, such as index -1 on an empty list, is swallowed and reads as 0. Items of 8 or
    ' fewer characters also read as 0.
    Try
      If enc.GetByteCount(Items.Item(nIndex)) > 8 Then
        ' GetBytes reads 0-based offset nProp-1, which is header position nProp, so pHighlight
        ' (4) reads the fourth character. Because the encoding is ASCII, only values 0 to 127
        ' read back unchanged.
        b = enc.GetBytes(Items.Item(nIndex), nProp - 1, 1)(0)
      End If
    Catch exCollection As Exception

    End Try

    Return b
  End Function
  Public Sub SetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal bVal As Byte)
    'Sets the custom property indicated to the indicated value

    If nIndex > -1 Then
      ' Items of 8 or fewer characters are left unchanged, so a property cannot be set before
      ' the item has text. Only -1 is screened, and any other out-of-range index throws.
      If Len(Items.Item(nIndex)) > 8 Then
        If nProp = 1 Then
          Items.Item(nIndex) = Chr(bVal) & Mid(Items.Item(nIndex), 2, Len(Items.Item(nIndex)) - 1)
        Else
          ' Keeps characters 1 to nProp-1, writes the value at nProp and keeps the rest, so the
          ' length never changes. For nProp 4, characters 1-3 and 5 onward survive.
          Items.Item(nIndex) = Mid(Items.Item(nIndex), 1, nProp - 1) & Chr(bVal) & Mid(Items.Item(nIndex), nProp + 1, Len(Items.Item(nIndex)) - 1)
        End If
      End If
    End If

  End Sub


  ''' <summary>
  ''' Removing and re-adding every item makes the list run OnMeasureItem for each row again. That
  ''' is how changes to Lines or to the heading and collapse flags reach the row heights. The
  ''' order is kept: for A, B, C the first loop stores C, B, A and the second re-adds A, B, C.
  ''' Selection is lost.
  ''' </summary>
  Public Sub Repaint()
    Dim aList As New ArrayList
    Dim nLast As Integer = Items.Count - 1
    Dim i As Integer


    'Put items in a temporary data store
    For i = nLast To 0 Step -1
      aList.Add(Items.Item(i))
      Items.RemoveAt(i)
    Next i

    'Listbox should be empty
    'put items back in in proper order
    For i = nLast To 0 Step -1
      Items.Add(aList.Item(i))
    Next i

    'Listbox should be back to normal
  End Sub

  Protected Overloads Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
    ' While bHoldRefresh is True nothing is painted, not even the background.
    If bHoldRefresh Then
      Return
    End If
    Dim index As Integer
    Dim g As Graphics
    Dim nHighlight As Byte
    Dim nPDF, nPMID As Byte
    Dim nNotHeading As Byte
    Dim rect As Rectangle = e.Bounds
    Dim bMultilineMode As Boolean
    Dim xPDF, xPMID As Integer
    Dim sFormat As StringFormat
    Dim sFilename As String
    Dim toShade As Boolean
    ' Zero-height rows are the hidden entries under a collapsed heading.
    If rect.Height = 0 Then
      Return
    End If
    xPDF = 0
    xPMID = 0
    index = e.Index
    sFilename = Me.GetText(index)


    nNotHeading = Me.GetProperty(index, pNotHeading)
    nPDF = Me.GetProperty(index, pPDF)
    nPMID = Me.GetProperty(index, pPMID)
    nHighlight = Me.GetProperty(index, pHighlight)


    g = e.Graphics
    Dim nTop As Integer = e.Bounds.Top
    Dim bHeading As Boolean = False


    toShade = (e.State And DrawItemState.Selected) = DrawItemState.Selected

    ' Any nonzero pNotHeading marks a normal entry. Otherwise the row is a heading: grey
    ' gradient when pHeadingCollapse is above 0, blue gradient when it is not.
    If nNotHeading <> 0 Then

      ''Is normal document entry
      If toShade Then
        ''Set a dark color if selected on screen
        If nHighlight = 7 Then
          g.FillRectangle(New SolidBrush(Color.DarkGray), rect)
        Else
          g.FillRectangle(New SolidBrush(Color.LightGray), rect)
        End If

      ElseIf nHighlight Then
        ''Uses selected highlit fore color on single select
        Dim highlightBrush As New SolidBrush(Color.White)
        ' Values 1 to 7 pick a colour. Any other nonzero value leaves the brush white.
        Select Case nHighlight
          Case 1
            highlightBrush.Color = Color.LightBlue
          Case 2
            highlightBrush.Color = Color.Blue
          Case 3
            highlightBrush.Color = Color.White
          Case 4
            highlightBrush.Color = Color.Orange
          Case 5
            highlightBrush.Color = Color.Lime
          Case 6
            highlightBrush.Color = Color.FromArgb(255, 231, 133, 133)
          Case 7
            highlightBrush.Color = Color.FromArgb(255, 150, 150, 150)
        End Select
        g.FillRectangle(highlightBrush, rect)

      ElseIf (e.Index Mod 2) Then
        ''checks every other line to shad it slightly
        g.FillRectangle(New SolidBrush(Color.FromArgb(255, 243, 243, 243)), rect)

      Else
        ''Else just sets the background color
        g.FillRectangle(New SolidBrush(Me.BackColor), rect)

      End If


    ElseIf (Me.GetProperty(e.Index, pHeadingCollapse) > 0) Then
      Dim collapsedBrush As LinearGradientBrush
      bHeading = True
      collapsedBrush = New  _
      LinearGradientBrush(rect, Color.LightGray, Color.White, LinearGradientMode.Vertical)
      Try
        collapsedBrush.SetSigmaBellShape(0.5!, 0.75!)
        g.FillRectangle(collapsedBrush, rect)
      Finally
        If Not (collapsedBrush Is Nothing) Then
          collapsedBrush.Dispose()
        End If
      End Try
    Else

      Dim headingBrush As LinearGradientBrush


      headingBrush = New  _
      LinearGradientBrush(rect, Color.LightBlue, Color.FromArgb(255, 0, 0, 153), LinearGradientMode.Vertical)

      Try
        headingBrush.SetSigmaBellShape(0.85!, 1.0!)
        g.FillRectangle(headingBrush, rect)
      Finally
        If Not (headingBrush Is Nothing) Then
          headingBrush.Dispose()
        End If
      End Try
    End If

    If Me._Lines > 1 Then

      ''Draws a dotted boundary around a multiline entry, aesthetic enhancement
      Dim dotPen As Pen
      dotPen = New Pen(Color.DarkBlue)
      Try
        dotPen.DashStyle = DashStyle.Dot
        g.DrawRectangle(dotPen, rect)

      Finally
        If Not (dotPen Is Nothing) Then
          dotPen.Dispose()
        End If
      End Try

    End If

    bMultilineMode = False
    If Me._Lines = 2 Then
      bMultilineMode = True
    ElseIf Me._Lines > 2 Then
      ' Above two lines, only rows measured taller than one font height use the stacked icon
      ' layout.
      If e.Bounds.Height > MyBase.FontHeight Then
        bMultilineMode = True
      End If
    End If
    If bMultilineMode Then
      ' Multiline rows reserve one 12-pixel column and stack both icons in it. PMIDIcon goes
      ' near the top and PDFIcon one font height lower, both at xPDF.
      If (nPDF Or nPMID) Then
        rect.Width = rect.Width - 12
        xPDF = rect.X + rect.Width + 1
      End If
    Else
      ' Single-line rows put the icons side by side, with PDF taken first so it sits rightmost.
      ' For a row at X 0 that is 200 wide, PDF is drawn at 189 and PMID at 180, leaving 179 for
      ' text.
      If nPDF Then
        rect.Width = rect.Width - 12
        xPDF = rect.X + rect.Width + 1
      End If
      If nPMID Then
        rect.Width = rect.Width - 9
        xPMID = rect.X + rect.Width + 1
      End If
    End If

    sFormat = New StringFormat
    sFormat.LineAlignment = StringAlignment.Near
    rect.Height = e.Bounds.Height
    If bMultilineMode Then
      If nPDF Then
        If Not IsNothing(PDFIcon) Then
          g.DrawIcon(PDFIcon, xPDF, nTop + MyBase.FontHeight)
        End If
      End If
      If nPMID Then
        If Not IsNothing(PMIDIcon) Then
          g.DrawIcon(PMIDIcon, xPDF, nTop + 4)
        End If
      End If
    Else
      If nPDF Then
        If Not IsNothing(PDFIcon) Then
          g.DrawIcon(PDFIcon, xPDF, nTop + 2)
        End If
      End If
      If nPMID Then
        If Not IsNothing(PMIDIcon) Then
          g.DrawIcon(PMIDIcon, xPMID, nTop + 2)
        End If
      End If
    End If

    If nNotHeading Then
      Dim textBrush As New SolidBrush(Me.ForeColor)
      g.DrawString(sFilename, Me.Font, textBrush, rect, sFormat)

    Else
      sFormat.LineAlignment = StringAlignment.Center

      If bHeading Then
        Dim collapsedTextBrush As New SolidBrush(Color.SlateGray)

        ' HeadingFont must be set before a heading row is drawn, because DrawString throws on a
        ' null font.
        g.DrawString(sFilename, HeadingFont, collapsedTextBrush, rect, sFormat)

      Else
        Dim headingTextBrush As New SolidBrush(Color.White)

        g.DrawString(sFilename, HeadingFont, headingTextBrush, rect, sFormat)
      End If
    End If
  End Sub

  Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
    ''measures descriptions in a multiline situation, allows width to be made small or large, but sets y to the correct vertical size for drawing multine descriptions
    Dim g As Graphics

    Dim bHeading As Boolean = Me.GetProperty(e.Index, pHeadingCollapse) > 0

    ' Here only a value of exactly 1 counts as a non-heading entry, while OnDrawItem treats any
    ' nonzero value as one.
    Dim bNotHeading As Boolean = Me.GetProperty(e.Index, pNotHeading) = 1

    If bNotHeading Then

      If bHeading Then
        ' A non-heading entry with its collapse flag set gets zero height, which hides it.
        ' OnDrawItem returns early for such rows.
        e.ItemHeight = 0
      ElseIf Me._Lines = 2 Then
        e.ItemHeight = MyBase.FontHeight * 2
      ElseIf Me._Lines > 2 Then
        Dim nPDF As Byte
        Dim nPMID As Byte
        Dim fLines As Single
        g = System.Drawing.Graphics.FromHwnd(Me.Handle)
        Dim sFormat As New StringFormat
        sFormat.LineAlignment = StringAlignment.Near
        Dim fWidth As Single
        Dim fText As Single
        ' 21 pixels are held back from the width, plus 12 for the icon column that OnDrawItem
        ' reserves in multiline mode.
        fWidth = Me.Width - 21
        nPDF = Me.GetProperty(e.Index, pPDF)
        nPMID = Me.GetProperty(e.Index, pPMID)
        If nPDF Or nPMID Then
          fWidth -= 12
        End If
        ' A layout width of 0 measures the text on one unwrapped line. Dividing by the usable
        ' width and rounding up gives the line count: 500 px of text over 160 px is 3.125, so
        ' the row gets 4 font heights.
        fText = g.MeasureString(Me.GetText(e.Index), Me.Font, 0, sFormat).Width
        fLines = fText / fWidth
        If fLines <> Int(fLines) Then
          fLines = Fix(fLines) + 1
        End If
        e.ItemHeight = MyBase.FontHeight * fLines
      Else
        e.ItemHeight = MyBase.FontHeight
      End If
    Else
      If bHeading Then
        e.ItemHeight = MyBase.FontHeight
      Else
        ' Expanded headings get one and a half font heights, converted with round-to-even: 13
        ' gives 20, 15 gives 22. Collapsed headings get one font height.
        e.ItemHeight = MyBase.FontHeight * 1.5
      End If
      Exit Sub
    End If

  End Sub


End Class

''' <summary>
''' Listbox enhanced to allow custom fonts appropriate to the item (based on the item text)
''' </summary>
''' <remarks></remarks>
Public Class CustomListBox

  <DebuggerNonUserCode()> _
  Public Sub New()
    MyBase.New()

    'This call is required by the Component Designer.
    InitializeComponent()

  End Sub

  <Category("FS"), Description("HeadingFont")> _
  Public Property HeadingFont() As Font

  <Category("FS"), Description("FolderFont")> _
  Public Property FolderFont() As Font


  Protected Overloads Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
    Dim bSelected As Boolean
    Dim nFont As Integer = 0
    Dim sText As String
    ''goes through list, bolding appropriately
    If Items.Count > 0 And e.Index > -1 Then
      sText = MyBase.GetItemText(Items.Item(e.Index))
    Else
      sText = ""
    End If

    ' Every <H> is removed, not only the leading one.
    If System.Text.RegularExpressions.Regex.IsMatch(sText, "^<H>") Then
      nFont = 1
      sText = System.Text.RegularExpressions.Regex.Replace _
            (sText, "<H>", "")
    ElseIf InStr(sText, ":") <> 0 Then
      nFont = 2
    Else
      ' Plain rows show only what follows the last backslash, since .* is greedy: "a\b\c.doc"
      ' becomes "c.doc". Text with no backslash is unchanged.
      sText = System.Text.RegularExpressions.Regex.Replace(sText, _
          ".*\\(.*)", "$1")
    End If

    Dim rect As Rectangle
    rect = e.Bounds
    Select Case nFont
      Case 1
        Dim headingBrush As New SolidBrush(Color.LightBlue)
        Try
          e.Graphics.FillRectangle(headingBrush, rect)

        Finally

          If Not (headingBrush Is Nothing) Then
            headingBrush.Dispose()
          End If

        End Try
      Case 2
        Dim folderBrush As New SolidBrush(Color.LightGray)
        Try
          e.Graphics.FillRectangle(folderBrush, rect)

        Finally


          If Not (folderBrush Is Nothing) Then
            folderBrush.Dispose()
          End If
        End Try


      Case Else
        Dim backBrush As New SolidBrush(Me.BackColor)
        Try
          e.Graphics.FillRectangle(backBrush, rect)
        Finally
          If Not (backBrush Is Nothing) Then
            backBrush.Dispose()
          End If
        End Try


    End Select

    bSelected = (e.State And DrawItemState.Selected) = DrawItemState.Selected
    ' Only plain rows show selection. Heading and folder rows look the same whether selected or
    ' not.
    If bSelected And nFont = 0 Then
      Dim selectedBrush As New SolidBrush(Color.LightGray)

      Try
        e.Graphics.FillRectangle(selectedBrush, rect)

      Finally
        If Not (selectedBrush Is Nothing) Then
          selectedBrush.Dispose()
        End If
      End Try

    End If
    Dim textBrush As New SolidBrush(Me.ForeColor)
    Dim sFormat As StringFormat
    Try
      sFormat = New StringFormat
      sFormat.LineAlignment = StringAlignment.Center

      Select Case nFont
        Case 1
          rect.Inflate(-3, 0)
          e.Graphics.DrawString(sText, _HeadingFont, textBrush, rect, sFormat)
        Case 2
          e.Graphics.DrawString(sText, _FolderFont, textBrush, rect, sFormat)
        Case Else
          e.Graphics.DrawString(sText, Font, textBrush, rect, sFormat)
      End Select
    Finally
      If Not (textBrush Is Nothing) Then
        textBrush.Dispose()
      End If
    End Try
  End Sub
End Class

''' <summary>
''' Textbox with almost all defaults of a textbox (this is just a frame fora  future version to be enhanced than the vanilla control)
''' </summary>
''' <remarks></remarks>
Public Class CustomTextBox

  <DebuggerNonUserCode()> _
  Public Sub New()
    MyBase.New()

    'This call is required by the Component Designer.
    InitializeComponent()

  End Sub

End Class

''' <summary>
''' Treeview with almost all defaults of a treeview (this is just a frame fora  future version to be enhanced than the vanilla control)
''' </summary>
''' <remarks></remarks>
Public Class CustomTreeView

  <DebuggerNonUserCode()> _
  Public Sub New()
    MyBase.New()

    'This call is required by the Component Designer.
    InitializeComponent()

  End Sub

End Class
