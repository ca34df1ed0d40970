' Owner-draws a list whose items are strings holding eight one-character property slots before the
' visible text, read and written by 1-based slot number. GetText, SetText, GetProperty and
' SetProperty handle that layout, and the other methods go through them. OnMeasureItem reads slots
' 1, 2, 3 and 6 to size rows, and OnDrawItem reads slots 1, 2, 3, 4 and 6 to pick fills, icons and
' fonts. OnMouseDown repeats OnDrawItem's icon geometry to report which icon was pressed, so the
' two must change together. OnDragOver and OnDragDrop share _rectLast to draw and erase a drop
' marker straight onto the control.
Imports System.ComponentModel

Public Class CustomCheckedListBox

#Region "Class declarations"

#Region "Constants"

    ''' <summary>
    ''' Default slot prefix that SetText gives an item without one: slot 1 holds 1, which OnDrawItem
    ''' and OnMeasureItem treat as an ordinary row, and slots 2 to 8 hold 0.
    ''' </summary>
    Private Const c10000000 As String = Chr(&H1) + Chr(&H0) + Chr(&H0) + Chr(&H0) + Chr(&H0) + Chr(&H0) + Chr(&H0) + Chr(&H0)

    Private Const pHighlight As Byte = 4    'byte 4 in pString 0 = not highlighted. 
    Private Const pPMID As Byte = 3         'byte 3 in pString 0 = not linked, 1 = linked.
    Private Const pNotHeading As Byte = 1   'value of 1 in byte 1 of pString determines not a heading
    Private Const pPDF As Byte = 2
    Private Const pMarkSelection As Byte = 5

    ''' <summary>
    ''' Slot 6: on a row with slot 1 set to 1, a nonzero value gives it height 0 in OnMeasureItem;
    ''' on a row with slot 1 zero, it selects the one-line gray gradient and SlateGray text instead
    ''' of the taller blue style.
    ''' </summary>
    Private Const pHeadingCollapse As Byte = 6

    Private Const cToMergeColor As Byte = 6

#End Region

    Public SortMethod As Byte      'Always sort on byte 1 of string

    Public HeadingsOn As Boolean
    Public IconsOn As Boolean

    Private enc As New System.Text.ASCIIEncoding

    ''' <summary>
    ''' The property slots under the names the Cite Manager reads them by.
    ''' </summary>
    Public Enum DataIndex As Byte
        ''' <summary>
        ''' Each value is a 1-based slot number for GetProperty and SetProperty; IsHighlighted
        ''' shares slot 3 with the PMID icon flag, and StartingMerge shares slot 6 with the collapse
        ''' flag.
        ''' </summary>
        HasCode = pNotHeading
        IsHighlighted = pPMID
        HighlightColorIndex = pHighlight
        StartingMerge = pHeadingCollapse
    End Enum

    ''' <summary>
    ''' Last drop marker drawn by OnDragOver; a Height of 0 means none has been drawn yet, and
    ''' OnDragDrop paints over it in BackColor.
    ''' </summary>
    Private _rectLast As Rectangle

#End Region

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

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
    Private _CollapsedHeadingFont As System.Drawing.Font
    <Description("HeadingFont"), Category("FS")> Public Property CollapsedHeadingFont() As System.Drawing.Font
        Get
            Return Me._CollapsedHeadingFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            Me._CollapsedHeadingFont = Value
        End Set
    End Property
    ''' <summary>
    ''' When Nothing, rows flagged in slot 2 keep their reserved space but show no icon, and
    ''' OnMouseDown never reports code 1.
    ''' </summary>
    Private _PDFIcon As System.Drawing.Icon
    <Description("PDFIcon"), Category("FS")> Public Property PDFIcon() As System.Drawing.Icon
        Get
            Return Me._PDFIcon
        End Get
        Set(ByVal Value As System.Drawing.Icon)
            Me._PDFIcon = Value
        End Set
    End Property

    ''' <summary>
    ''' Row layout: 2 makes every row multi-line; a value above 2 sizes ordinary rows by their text
    ''' width and treats any row taller than one font line as multi-line; any value above 1 also
    ''' draws a dotted border around each row.
    ''' </summary>
    Private _Lines As Byte
    <Description("Multiline"), Category("FS")> Public Property Lines() As Byte
        Get
            Return _Lines
        End Get
        Set(ByVal value As Byte)
            _Lines = value
        End Set
    End Property
    Private _PMIDIcon As System.Drawing.Icon
    <Description("PMIDIcon"), Category("FS")> Public Property PMIDIcon() As System.Drawing.Icon
        Get
            Return Me._PMIDIcon
        End Get
        Set(ByVal Value As System.Drawing.Icon)
            Me._PMIDIcon = Value
        End Set
    End Property
    ''' <summary>
    ''' While True, OnDrawItem returns at once, so rows that come up for drawing stay unpainted
    ''' until they are drawn again.
    ''' </summary>
    Private _bHoldRefresh As Boolean
    <Description("HoldRefresh"), Category("FS")> Public Property bHoldRefresh() As Boolean
        Get
            Return Me._bHoldRefresh
        End Get
        Set(ByVal Value As Boolean)
            Me._bHoldRefresh = Value
        End Set
    End Property

    Private _nIconPressedCode As Integer
    <Description("IconPressedCode"), Category("FS")> Public Property nIconPressedCode() As Integer
        Get
            Return Me._nIconPressedCode
        End Get
        Set(ByVal Value As Integer)
            Me._nIconPressedCode = Value
        End Set
    End Property

#End Region

    Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        With Me
            Dim gRect As System.Drawing.Graphics
            Dim markerColor As Color
            Dim clientPoint As Point
            Dim nIndex As Integer
            Dim rectToDraw As Rectangle
            ' Drag coordinates arrive in screen space, so they are mapped to the control before
            ' the row lookup.
            clientPoint = .PointToClient(New Point(drgevent.X, drgevent.Y))
            nIndex = .IndexFromPoint(clientPoint)
            ' Outside any row nothing is drawn.
            If nIndex <> ListBox.NoMatches Then
                rectToDraw = .GetItemRectangle(nIndex)
                rectToDraw.Height = rectToDraw.Height - 2
                ' Without Ctrl the marker is a thin line across the full width at the row's top;
                ' with Ctrl it outlines the row, 2 pixels shorter.
                If (Control.ModifierKeys And Keys.Control) = 0 Then
                    rectToDraw = New Rectangle(0, rectToDraw.Y, .Bounds.Width, 1)
                End If
                markerColor = Color.Brown
                gRect = .CreateGraphics()
                ' The marker is redrawn only when the target row's top changes, and the old marker
                ' is erased by drawing it again in BackColor.
                If _rectLast.Height = 0 Then
                    gRect.DrawRectangle(New Pen(markerColor, 1.0!), rectToDraw)
                    _rectLast = rectToDraw
                ElseIf Not (_rectLast.Y = rectToDraw.Y) Then
                    gRect.DrawRectangle(New Pen(.BackColor, 1.0!), _rectLast)
                    gRect.DrawRectangle(New Pen(markerColor, 1.0!), rectToDraw)
                    _rectLast = rectToDraw
                End If
            End If

            MyBase.OnDragOver(drgevent)

        End With
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        With Me
            Dim gRectErase As Graphics
            'erase final rectangle
            gRectErase = .CreateGraphics()
            ' Erases the last marker before the base raises DragDrop; _rectLast keeps its value,
            ' so the first move of the next drag paints over that spot again before drawing.
            gRectErase.DrawRectangle(New Pen(.BackColor, 1.0!), _rectLast)
            MyBase.OnDragDrop(drgevent)
        End With
    End Sub

    ''' <summary>
    ''' Before the MouseDown handlers run, nIconPressedCode tells where the press is: 1 on the PDF
    ''' icon drawn for the row, 2 on its PMID icon, 0 elsewhere. The icons stand where OnDrawItem
    ''' draws them.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Me._nIconPressedCode = 0
        Dim nIndex As Integer = Me.IndexFromPoint(e.Location)
        If nIndex > -1 Then
            Dim rect As Rectangle = Me.GetItemRectangle(nIndex)
            Dim bHasPDF As Byte = Me.GetProperty(nIndex, pPDF)
            Dim bHasPMID As Byte = Me.GetProperty(nIndex, pPMID)
            ' Mirrors OnDrawItem: with 12 pixels reserved, the icon column starts at rect.X +
            ' (Width - 12) + 1, which is 11 pixels in from the right edge.
            Dim nIconsX As Integer = rect.X + rect.Width - 11
            Dim ptPDF, ptPMID As Point
            ' Same multi-line test as OnDrawItem; in that case both icons share one column, with
            ' PMID near the top and PDF one font line down.
            If _Lines = 2 OrElse (_Lines > 2 AndAlso rect.Height > Me.FontHeight) Then
                ptPDF = New Point(nIconsX, rect.Top + Me.FontHeight)
                ptPMID = New Point(nIconsX, rect.Top + 4)
            Else
                ptPDF = New Point(nIconsX, rect.Top + 2)
                ' Single-line rows place the icons side by side: for a row at X 0 and 200 wide,
                ' PDF sits at 189 and PMID at 180, or PMID at 192 when the row has no PDF.
                ptPMID = New Point(If(bHasPDF, nIconsX - 9, nIconsX + 3), rect.Top + 2)
            End If
            ' PDF is tested first, so a point inside both icon areas reports 1.
            If bHasPDF AndAlso Not IsNothing(Me.PDFIcon) AndAlso New Rectangle(ptPDF, Me.PDFIcon.Size).Contains(e.Location) Then
                Me._nIconPressedCode = 1
            ElseIf bHasPMID AndAlso Not IsNothing(Me.PMIDIcon) AndAlso New Rectangle(ptPMID, Me.PMIDIcon.Size).Contains(e.Location) Then
                Me._nIconPressedCode = 2
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Text starts at character 9, after the eight slots; an item of 8 characters or fewer, a bad
    ''' index or any other error gives an empty string.
    ''' </summary>
    Public Function GetText(ByVal nIndex As Integer) As String
        With Me
            GetText = ""
            Try
                If Len(.Items(nIndex)) > 8 Then
                    GetText = Mid(.Items(nIndex), 9, Len(.Items(nIndex)) - 8)
                End If
            Catch e As Exception
            End Try
        End With
    End Function

    ''' <summary>
    ''' An item longer than 8 characters keeps its slots; a shorter item, including one of exactly 8
    ''' characters, gets the default prefix c10000000, so its old slot values are lost. A negative
    ''' index does nothing.
    ''' </summary>
    Public Sub SetText(ByVal nIndex As Integer, ByRef sText As String)
        With Me
            If nIndex > -1 Then
                If Len(.Items(nIndex)) > 8 Then
                    .Items.Item(nIndex) = (Mid(.Items(nIndex), 1, 8) & (sText))
                Else
                    .Items.Item(nIndex) = (c10000000 & (sText))
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the character at 1-based position nProp as a byte; for example, nProp 4 reads the
    ''' highlight slot. Items of 8 characters or fewer, and any error such as a bad index, give 0.
    ''' </summary>
    Public Function GetProperty(ByVal nIndex As Integer, ByVal nProp As Integer) As Byte
        With Me
            GetProperty = Nothing
            Try
                If enc.GetByteCount(.Items(nIndex)) > 8 Then
                    GetProperty = enc.GetBytes(CType(.Items(nIndex), Char()), nProp - 1, 1)(0)

                End If
            Catch e As Exception
            End Try
        End With
    End Function

    ''' <summary>
    ''' Rebuilds the item string around one replaced character: for nProp 4 it keeps characters 1 to
    ''' 3, adds Chr(bVal), then adds characters 5 onward. Items of 8 characters or fewer and
    ''' negative indexes stay unchanged.
    ''' </summary>
    Public Sub SetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal bVal As Byte)

        With Me
            If nIndex > -1 Then
                If Len(.Items(nIndex)) > 8 Then
                    If nProp = 1 Then
                        .Items.Item(nIndex) = Chr(bVal) & Mid(.Items(nIndex), 2, Len(.Items(nIndex)) - 1)
                    Else
                        .Items.Item(nIndex) = Mid(.Items(nIndex), 1, (nProp - 1)) & Chr(bVal) & Mid(.Items(nIndex), (nProp + 1), (Len(.Items(nIndex)) - 1))
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Removes every item and adds it back in the same order, so each row is laid out and drawn
    ''' again. For items A, B, C the first loop fills colTemp as C, B, A, and the second loop adds
    ''' colTemp(2), (1) and (0), giving A, B, C again.
    ''' </summary>
    Public Sub Repaint()
        Dim colTemp As New ArrayList
        Dim i As Integer
        Dim nLast As Integer
        With Me
            nLast = .Items.Count - 1
            For i = nLast To 0 Step -1
                colTemp.Add(.Items(i))
                .Items.RemoveAt(i)
            Next i
            For i = nLast To 0 Step -1
                .Items.Add(colTemp.Item(i))
            Next i
        End With
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' Zero-height rows, which OnMeasureItem gives to collapsed rows, are also skipped below.
        If Me.bHoldRefresh Then Exit Sub

        Dim txt As String
        Dim bContinuationHeading As Boolean
        With Me
            If e.Bounds.Height = 0 Then Exit Sub

            Dim nIndex As Integer
            Dim bHeading As Byte

            Dim rectc As Rectangle
            Dim nTop As Integer
            Dim bHasPMID, bHasPDF, bHighlight As Byte
            Dim bMark As Boolean
            Dim nTextPDF, nTextPMID As Integer
            nTextPDF = 0 : nTextPMID = 0
            rectc = e.Bounds

            nIndex = e.Index
            ' For index -1, as when the list is empty, GetText and GetProperty swallow the error
            ' and return an empty string and 0.
            txt = .GetText(nIndex)

            ' bHeading holds slot 1; despite its name, a nonzero value selects the ordinary-row
            ' style below, with highlight fills, Font and top-aligned text.
            bHeading = .GetProperty(nIndex, pNotHeading)
            bHasPDF = .GetProperty(nIndex, pPDF)
            bHasPMID = .GetProperty(nIndex, pPMID)
            bHighlight = .GetProperty(nIndex, pHighlight)
            nTop = e.Bounds.Top

            bContinuationHeading = False

            bMark = (e.State And DrawItemState.Selected) = DrawItemState.Selected

            If bHeading Then
                'display rectangle area
                With e
                    If bMark Then
                        If bHighlight = 7 Then
                            .Graphics.FillRectangle(New SolidBrush(Color.DarkGray), e.Bounds)
                        Else
                            .Graphics.FillRectangle(New SolidBrush(Color.LightGray), e.Bounds)
                        End If
                    Else
                        ' Highlight slot values 1 to 7 choose a fill; any higher value keeps the
                        ' white brush.
                        If bHighlight Then
                            Dim b As System.Drawing.SolidBrush
                            b = New SolidBrush(Color.White)
                            Select Case bHighlight
                                Case 1
                                    b.Color = Color.LightBlue
                                Case 2
                                    b.Color = Color.Blue
                                Case 3
                                    b.Color = Color.White
                                Case 4
                                    b.Color = Color.Orange
                                Case 5
                                    b.Color = Color.Lime
                                Case 6
                                    b.Color = Color.FromArgb(231, 133, 133)
                                Case 7
                                    b.Color = Color.FromArgb(&H96, &H96, &H96)
                            End Select
                            .Graphics.FillRectangle(b, e.Bounds)
                        Else
                            ' Unhighlighted rows alternate: odd indexes get a light gray stripe
                            ' and even indexes get BackColor.
                            If e.Index Mod 2 Then
                                .Graphics.FillRectangle(New SolidBrush(Color.FromArgb(255, &HF3, &HF3, &HF3)), e.Bounds)
                            Else
                                .Graphics.FillRectangle(New SolidBrush(.BackColor), e.Bounds)
                            End If
                        End If
                    End If
                End With
            Else
                ' Rows with slot 1 zero get a vertical gradient, light gray to white when slot 6
                ' is set and light blue to dark blue otherwise; selection does not change these
                ' rows.
                If .GetProperty(e.Index, pHeadingCollapse) > 0 Then
                    bContinuationHeading = True
                    Using brSchattering As System.Drawing.Drawing2D.LinearGradientBrush = _
                               New Drawing2D.LinearGradientBrush(e.Bounds, _
                                    Color.LightGray, _
                                    Color.White, _
                                    Drawing2D.LinearGradientMode.Vertical)
                        brSchattering.SetSigmaBellShape(0.5, 0.75)
                        e.Graphics.FillRectangle(brSchattering, e.Bounds)
                    End Using
                Else
                    Using brSchattering As System.Drawing.Drawing2D.LinearGradientBrush = _
    New Drawing2D.LinearGradientBrush(e.Bounds, _
         Color.LightBlue, _
         Color.FromArgb(255, 0, 0, 153), _
         Drawing2D.LinearGradientMode.Vertical)
                        brSchattering.SetSigmaBellShape(0.85, 1)
                        e.Graphics.FillRectangle(brSchattering, e.Bounds)
                    End Using
                End If
            End If

            If _Lines > 1 Then
                Using myPen As New Pen(Color.DarkBlue)
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                    e.Graphics.DrawRectangle(myPen, e.Bounds)
                End Using
            End If
            Dim bMultiLine As Boolean
            bMultiLine = False
            If _Lines = 2 Then
                bMultiLine = True
            ElseIf _Lines > 2 Then
                If e.Bounds.Height > Me.FontHeight Then bMultiLine = True
            End If


            If bMultiLine Then
                'Switch PDF and PMID
                If bHasPDF Or bHasPMID Then
                    rectc.Width = rectc.Width - 12

                    nTextPDF = rectc.X + rectc.Width + 1
                End If
            Else
                If bHasPDF Then
                    rectc.Width = rectc.Width - 12

                    nTextPDF = rectc.X + rectc.Width + 1

                End If
                If bHasPMID Then
                    '9 pixels width for icon
                    rectc.Width = rectc.Width - 9

                    nTextPMID = rectc.X + rectc.Width + 1
                End If
            End If
            Dim myStringFormat As New System.Drawing.StringFormat
            myStringFormat.LineAlignment = StringAlignment.Near

            rectc.Height = e.Bounds.Height
            If bMultiLine Then
                'Switch PDF and PMID
                If bHasPDF Then
                    If Not IsNothing(.PDFIcon) Then
                        e.Graphics.DrawIcon(.PDFIcon, nTextPDF, nTop + .FontHeight)
                    End If
                End If

                If bHasPMID Then
                    If Not IsNothing(.PMIDIcon) Then
                        e.Graphics.DrawIcon(.PMIDIcon, nTextPDF, nTop + 4)
                    End If
                End If
            Else
                If bHasPDF Then
                    If Not IsNothing(.PDFIcon) Then
                        e.Graphics.DrawIcon(.PDFIcon, nTextPDF, nTop + 2)
                    End If
                End If

                If bHasPMID Then
                    If Not IsNothing(.PMIDIcon) Then
                        e.Graphics.DrawIcon(.PMIDIcon, nTextPMID, nTop + 2)
                    End If
                End If

            End If
            If bHeading Then
                With e
                    Dim brush As SolidBrush = New SolidBrush(ForeColor)

                    rectc.Inflate(0, 0)
                    e.Graphics.DrawString(txt, Font, brush, rectc, myStringFormat)

                End With
            Else
                ' Rows with slot 1 zero are centered vertically in HeadingFont, in SlateGray under
                ' slot 6 and in white on the blue gradient.
                myStringFormat.LineAlignment = System.Drawing.StringAlignment.Center
                With e
                    If bContinuationHeading Then
                        Dim brush As SolidBrush = New SolidBrush(Color.SlateGray)
                        e.Graphics.DrawString(txt, HeadingFont, brush, rectc, myStringFormat)
                    Else
                        Dim brush As SolidBrush = New SolidBrush(Color.White)
                        e.Graphics.DrawString(txt, HeadingFont, brush, rectc, myStringFormat)
                    End If
                End With
            End If
        End With
    End Sub

    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        With Me

            Dim bHeading As Boolean
            Dim bContinuationHeading As Boolean


            ' Heights follow the same slots as drawing: a row with slot 1 set to 1 and slot 6
            ' nonzero gets height 0 and is hidden.
            bContinuationHeading = .GetProperty(e.Index, pHeadingCollapse) > 0
            bHeading = .GetProperty(e.Index, pNotHeading) = 1


            If bHeading Then
                If bContinuationHeading Then
                    'Collapse header
                    e.ItemHeight = 0
                ElseIf .Lines = 2 Then
                    e.ItemHeight = Me.FontHeight * 2
                ElseIf .Lines > 2 Then
                    Dim grfx As Graphics
                    Dim dblWidth, dblNoLines As Single
                    Dim bHasPDF, bHasPMID As Byte
                    Dim sf As New StringFormat
                    Dim size As System.Drawing.SizeF
                    sf.LineAlignment = StringAlignment.Near
                    ' Measures the text as one unwrapped line (width 0) and divides it by the
                    ' space left: the control width minus 21, minus 12 more when either icon is
                    ' flagged.
                    grfx = Graphics.FromHwnd(.Handle)
                    dblWidth = .Width - 21
                    bHasPDF = .GetProperty(e.Index, pPDF)
                    bHasPMID = .GetProperty(e.Index, pPMID)

                    If bHasPDF Or bHasPMID Then dblWidth = dblWidth - 12
                    size = grfx.MeasureString(.GetText(e.Index), .Font, 0, sf)
                    dblNoLines = size.Width / dblWidth
                    ' Rounds up: text 500 pixels wide in 200 pixels gives 2.5, so 3 lines and a
                    ' height of 3 * FontHeight.
                    If dblNoLines <> Int(dblNoLines) Then dblNoLines = Fix(dblNoLines) + 1

                    e.ItemHeight = Me.FontHeight * dblNoLines

                Else
                    e.ItemHeight = Me.FontHeight
                End If
            Else
                ' Rows with slot 1 zero are one font line high when slot 6 is set and one and a
                ' half lines otherwise, so a FontHeight of 14 gives 21.
                If bContinuationHeading Then
                    e.ItemHeight = Me.FontHeight
                Else
                    e.ItemHeight = Me.FontHeight * 1.5
                End If
            End If

        End With
    End Sub
End Class
