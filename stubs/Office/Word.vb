' Stand-in for Word's object model (Microsoft.Office.Interop.Word), not Word itself: only the members
' that the add-in calls. A document is its text with fields in it; a field's result text stands in the
' document's text at the field's place, its code text beside it.
Imports System.Text.RegularExpressions

Namespace Global.Microsoft.Office.Interop.Word

    Public Enum WdColorIndex
        wdAuto = 0
        wdNoHighlight = 0
        wdBrightGreen = 4
        wdYellow = 7
    End Enum

    Public Enum WdUnits
        wdCharacter = 1
        wdStory = 6
    End Enum

    Public Enum WdFieldType
        wdFieldIncludeText = 68
    End Enum

    Public Enum WdFindWrap
        wdFindStop = 0
        wdFindContinue = 1
    End Enum

    Public Class Application
        Public Property ActiveDocument As Document

        Public ReadOnly Property Selection As Selection
            Get
                If ActiveDocument Is Nothing Then Return Nothing
                Return ActiveDocument.Selection
            End Get
        End Property
    End Class

    ''' <summary>The window a document is shown in; task panes are added to it.</summary>
    Public Class Window
        Public ReadOnly Property Document As _Document
        Public Sub New(ByVal doc As _Document)
            Document = doc
        End Sub
    End Class

    ''' <summary>The document's members; Document is what the host opens.</summary>
    Public Class _Document
        Friend Text As String = ""
        Friend FieldList As New List(Of Field)
        ''' <summary>The highlight of each character of the text.</summary>
        Public ReadOnly Highlights As New List(Of WdColorIndex)
        ''' <summary>
        ''' Only the flag is stored; edits made while it is True are not tracked as revisions here,
        ''' unlike in Word.
        ''' </summary>
        Public Property TrackRevisions As Boolean
        Public Property Path As String = ""
        Public Property Name As String = ""
        Public ReadOnly Property Selection As Selection
        Public ReadOnly Property ActiveWindow As Window
        Public ReadOnly Property CustomDocumentProperties As New DocumentProperties

        Protected Sub New(ByVal sText As String)
            Text = sText
            Highlights.AddRange(New WdColorIndex(sText.Length - 1) {})
            Selection = New Selection(Me)
            ActiveWindow = New Window(Me)
        End Sub

        Public Function Range() As Range
            Return New Range(Me, 0, Text.Length)
        End Function

        Public ReadOnly Property Fields As Fields
            Get
                Return Range().Fields
            End Get
        End Property

        ''' <summary>Raised whenever the text or a field changes, so that a window can show it anew.</summary>
        Public Event Changed As EventHandler

        ''' <summary>Puts sNew in place of the text from nStart, nLength long; a field whose result holds that
        ''' span takes the change, a field inside it goes, the fields after it move.</summary>
        Friend Sub ReplaceSpan(ByVal nStart As Integer, ByVal nLength As Integer, ByVal sNew As String, Optional ByVal oTarget As Field = Nothing)
            If sNew Is Nothing Then sNew = ""
            Dim nEnd As Integer = nStart + nLength
            Dim nDelta As Integer = sNew.Length - nLength
            Text = Text.Substring(0, nStart) & sNew & Text.Substring(nEnd)
            Highlights.RemoveRange(nStart, nLength)
            Highlights.InsertRange(nStart, New WdColorIndex(sNew.Length - 1) {})
            For Each f As Field In FieldList.ToArray()
                If f Is oTarget OrElse (f.Start <= nStart AndAlso nEnd <= f.Finish AndAlso (nLength > 0 OrElse (f.Start < nStart AndAlso nStart < f.Finish))) Then
                    f.ResultText = f.ResultText.Substring(0, nStart - f.Start) & sNew & f.ResultText.Substring(nEnd - f.Start)
                ElseIf nLength > 0 AndAlso nStart <= f.Start AndAlso f.Finish <= nEnd Then
                    FieldList.Remove(f)
                ElseIf f.Start >= nEnd Then
                    f.Start += nDelta
                End If
            Next
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Function AddField(ByVal nStart As Integer, ByVal sCode As String, ByVal sResult As String) As Field
            Dim f As New Field(Me) With {.Start = nStart, .CodeText = sCode, .ResultText = ""}
            For Each g As Field In FieldList
                If g.Start >= nStart Then g.Start += sResult.Length
            Next
            Text = Text.Insert(nStart, sResult)
            Highlights.InsertRange(nStart, New WdColorIndex(sResult.Length - 1) {})
            f.ResultText = sResult
            FieldList.Add(f)
            FieldList.Sort(Function(a, b) a.Start.CompareTo(b.Start))
            RaiseEvent Changed(Me, EventArgs.Empty)
            Return f
        End Function

        Friend Sub RemoveField(ByVal f As Field)
            If Not FieldList.Remove(f) Then Return
            Dim nLength As Integer = f.ResultText.Length
            Text = Text.Remove(f.Start, nLength)
            Highlights.RemoveRange(f.Start, nLength)
            For Each g As Field In FieldList
                If g.Start > f.Start OrElse (g.Start = f.Start AndAlso nLength > 0) Then g.Start -= nLength
            Next
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Sub NotifyChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class Document
        Inherits _Document
        Public Sub New(Optional ByVal sText As String = "")
            MyBase.New(sText)
        End Sub

        ''' <summary>A document from text in which each field is written {{code||result}}.</summary>
        Public Shared Function FromText(ByVal sText As String) As Document
            Dim doc As New Document("")
            Dim nLast As Integer = 0
            For Each m As Match In Regex.Matches(sText, "\{\{(.*?)\|\|(.*?)\}\}", RegexOptions.Singleline)
                doc.ReplaceSpan(doc.Text.Length, 0, sText.Substring(nLast, m.Index - nLast))
                doc.AddField(doc.Text.Length, m.Groups(1).Value, m.Groups(2).Value)
                nLast = m.Index + m.Length
            Next
            doc.ReplaceSpan(doc.Text.Length, 0, sText.Substring(nLast))
            Return doc
        End Function
    End Class

    Public Class Field
        Private ReadOnly oDoc As _Document
        Friend Start As Integer
        Friend CodeText As String = ""
        Friend ResultText As String = ""
        Public Property Data As String
        Public Property ShowCodes As Boolean
        Public Property Highlight As WdColorIndex

        Friend Sub New(ByVal doc As _Document)
            oDoc = doc
        End Sub

        Friend ReadOnly Property Finish As Integer
            Get
                Return Start + ResultText.Length
            End Get
        End Property

        Public ReadOnly Property Code As Range
            Get
                Return New Range(oDoc, Me, True)
            End Get
        End Property

        Public ReadOnly Property Result As Range
            Get
                Return New Range(oDoc, Me, False)
            End Get
        End Property

        Public Sub Delete()
            oDoc.RemoveField(Me)
        End Sub
    End Class

    ''' <summary>1-based, over the fields as they stand when it is made, so For Each survives Delete.</summary>
    Public Class Fields
        Implements IEnumerable
        Private ReadOnly aFields As List(Of Field)

        Friend Sub New(ByVal list As List(Of Field))
            aFields = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return aFields.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As Field
            Get
                Return aFields(nIndex - 1)
            End Get
        End Property

        ''' <summary>Puts a new field in place of the range's text; its code names the type.</summary>
        Public Function Add(ByVal oWhere As Range, Optional ByVal nType As Object = Nothing) As Field
            Dim nStart As Integer = oWhere.Start
            If oWhere.End > nStart Then oWhere.Text = ""
            ' With no type given, this stub makes an INCLUDETEXT field, while Word's default is an
            ' empty field. Any other type gets empty code text here.
            Dim sCode As String = If(CInt(If(nType, WdFieldType.wdFieldIncludeText)) = WdFieldType.wdFieldIncludeText, " INCLUDETEXT ", "")
            Return oWhere.Document.AddField(nStart, sCode, "")
        End Function

        ''' <summary>
        ''' Nothing is updated and 0 always comes back. Word recomputes each field's result and
        ''' returns 0 only when no field fails.
        ''' </summary>
        Public Function Update() As Integer
            Return 0
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return aFields.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Font
        ''' <summary>
        ''' Bold here changes no text and is lost with the Range that holds it, unlike in Word,
        ''' where it bolds the range's characters.
        ''' </summary>
        Public Property Bold As Integer
    End Class

    ''' <summary>A span of the document's text, or the code or the result of one field.</summary>
    Public Class Range
        Friend ReadOnly Document As _Document
        Private oField As Field
        Private ReadOnly bCode As Boolean
        Private nStart, nEnd As Integer
        Public ReadOnly Property Font As New Font

        Friend Sub New(ByVal doc As _Document, ByVal s As Integer, ByVal e As Integer)
            Document = doc
            nStart = s
            nEnd = e
        End Sub

        Friend Sub New(ByVal doc As _Document, ByVal f As Field, ByVal isCode As Boolean)
            Document = doc
            oField = f
            bCode = isCode
        End Sub

        Public Property Start As Integer
            Get
                If oField IsNot Nothing Then Return oField.Start
                Return nStart
            End Get
            Set(ByVal value As Integer)
                nStart = Math.Max(0, Math.Min(value, Document.Text.Length))
                If nEnd < nStart Then nEnd = nStart
            End Set
        End Property

        Public ReadOnly Property [End] As Integer
            Get
                If oField IsNot Nothing Then Return oField.Finish
                Return Math.Min(nEnd, Document.Text.Length)
            End Get
        End Property

        Public Property Text As String
            Get
                If oField IsNot Nothing Then Return If(bCode, oField.CodeText, oField.ResultText)
                Return Document.Text.Substring(Start, [End] - Start)
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                If bCode Then
                    oField.CodeText = value
                    Document.NotifyChanged()
                ElseIf oField IsNot Nothing Then
                    Document.ReplaceSpan(oField.Start, oField.ResultText.Length, value, oField)
                Else
                    Document.ReplaceSpan(Start, [End] - Start, value)
                    nEnd = nStart + value.Length
                End If
            End Set
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Dim list As New List(Of Field)
                If oField IsNot Nothing Then
                    If Not bCode Then list.Add(oField)
                Else
                    Dim s As Integer = Start, e As Integer = [End]
                    ' A field is in the range when its start is; a collapsed range is in the field round it.
                    For Each f As Field In Document.FieldList
                        If If(e > s, s <= f.Start AndAlso (f.Start < e OrElse f.Start = Document.Text.Length), f.Start <= s AndAlso s <= f.Finish) Then list.Add(f)
                    Next
                End If
                Return New Fields(list)
            End Get
        End Property

        Public WriteOnly Property HighlightColorIndex As WdColorIndex
            Set(ByVal value As WdColorIndex)
                For Each f As Field In Fields
                    f.Highlight = value
                Next
                For i As Integer = Start To [End] - 1
                    Document.Highlights(i) = value
                Next
                Document.NotifyChanged()
            End Set
        End Property

        ''' <summary>From a field's result, the first character moved over is the field's end mark.</summary>
        Public Function MoveEnd(Optional ByVal Unit As Object = Nothing, Optional ByVal Count As Object = Nothing) As Integer
            Dim nOld As Integer = [End]
            Dim nCount As Integer = CInt(If(Count, 1))
            If oField IsNot Nothing AndAlso Not bCode Then
                nStart = oField.Start
                oField = Nothing
                nCount -= 1
            End If
            If CInt(If(Unit, WdUnits.wdCharacter)) = WdUnits.wdStory Then
                nEnd = Document.Text.Length
            Else
                nEnd = Math.Max(nStart, Math.Min(nOld + nCount, Document.Text.Length))
            End If
            Return nEnd - nOld
        End Function

        ''' <summary>Puts the clipboard's text (rich text read as plain text) in place of the range.</summary>
        Public Sub Paste()
            Text = Selection.ClipboardText()
        End Sub
    End Class

    Public Class Selection
        Private ReadOnly oDoc As _Document
        Private nStart, nEnd As Integer

        Friend Sub New(ByVal doc As _Document)
            oDoc = doc
        End Sub

        Public Property Start As Integer
            Get
                Return Math.Min(nStart, oDoc.Text.Length)
            End Get
            Set(ByVal value As Integer)
                nStart = Math.Max(0, Math.Min(value, oDoc.Text.Length))
                If nEnd < nStart Then nEnd = nStart
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return Math.Min(nEnd, oDoc.Text.Length)
            End Get
            Set(ByVal value As Integer)
                nEnd = Math.Max(Start, Math.Min(value, oDoc.Text.Length))
            End Set
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(oDoc, Start, [End])
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return Range.Fields
            End Get
        End Property

        Public Property Text As String
            Get
                Return Range.Text
            End Get
            Set(ByVal value As String)
                Dim r As Range = Range
                r.Text = value
                nEnd = nStart + If(value, "").Length
            End Set
        End Property

        Public ReadOnly Property Find As New Find(Me)

        Friend ReadOnly Property Document As _Document
            Get
                Return oDoc
            End Get
        End Property

        ''' <summary>
        ''' Unit and Extend are ignored, and the selection always collapses to the start of the
        ''' whole text. Word moves to the start of the line unless Unit says otherwise, and extends
        ''' the selection when Extend asks for it.
        ''' </summary>
        Public Function HomeKey(Optional ByVal Unit As Object = Nothing, Optional ByVal Extend As Object = Nothing) As Integer
            nStart = 0
            nEnd = 0
            Return 0
        End Function

        ''' <summary>
        ''' Unit and Extend are ignored here too: the selection always collapses to the end of the
        ''' whole text, where Word moves to the end of the line by default.
        ''' </summary>
        Public Function EndKey(Optional ByVal Unit As Object = Nothing, Optional ByVal Extend As Object = Nothing) As Integer
            nStart = oDoc.Text.Length
            nEnd = nStart
            Return 0
        End Function

        ''' <summary>A paragraph mark in place of the selection, which then holds it.</summary>
        Public Sub InsertParagraph()
            Text = vbCr
        End Sub

        Public Sub Paste()
            Dim sText As String = ClipboardText()
            Text = sText
            nStart = nEnd
        End Sub

        Public Sub Copy()
            Dim sText As String = Text
            If sText <> "" Then Clipboard.SetText(sText)
        End Sub

        Friend Shared Function ClipboardText() As String
            Dim data As IDataObject = Clipboard.GetDataObject()
            If data Is Nothing Then Return ""
            If data.GetDataPresent(DataFormats.Rtf) Then
                Using rtb As New RichTextBox
                    rtb.Rtf = CStr(data.GetData(DataFormats.Rtf))
                    Return rtb.Text.Replace(vbLf, vbCr)
                End Using
            End If
            Return If(CStr(data.GetData(DataFormats.UnicodeText)), If(CStr(data.GetData(DataFormats.Text)), ""))
        End Function
    End Class

    Public Class Replacement
        Public Property Text As String = ""
    End Class

    ''' <summary>Finds in the document's text from the selection on, selects the hit, and replaces one
    ''' (Replace 1) or all (Replace 2).</summary>
    Public Class Find
        Private ReadOnly oSel As Selection
        Public Property Text As String = ""
        Public ReadOnly Property Replacement As New Replacement
        Public Property Forward As Boolean = True
        Public Property Wrap As WdFindWrap
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchWildcards As Boolean
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean

        Friend Sub New(ByVal sel As Selection)
            oSel = sel
        End Sub

        Public Sub ClearFormatting()
        End Sub

        Public Function Execute(Optional ByVal FindText As Object = Nothing, Optional ByVal MatchCase As Object = Nothing,
                                Optional ByVal MatchWholeWord As Object = Nothing, Optional ByVal MatchWildcards As Object = Nothing,
                                Optional ByVal MatchSoundsLike As Object = Nothing, Optional ByVal MatchAllWordForms As Object = Nothing,
                                Optional ByVal Forward As Object = Nothing, Optional ByVal Wrap As Object = Nothing,
                                Optional ByVal Format As Object = Nothing, Optional ByVal ReplaceWith As Object = Nothing,
                                Optional ByVal Replace As Object = Nothing) As Boolean
            Dim sFind As String = CStr(If(FindText, Me.Text))
            Dim sReplace As String = CStr(If(ReplaceWith, Replacement.Text))
            Dim bCase As Boolean = CBool(If(MatchCase, Me.MatchCase))
            Dim bWhole As Boolean = CBool(If(MatchWholeWord, Me.MatchWholeWord))
            Dim nReplace As Integer = CInt(If(Replace, 0))
            If sFind = "" Then Return False
            ' The text is always escaped, so with MatchWildcards set a wildcard pattern is still
            ' looked for literally, where Word would read it as a pattern. MatchSoundsLike,
            ' MatchAllWordForms, Format and Forward are not used either, so the search always runs
            ' forward.
            Dim sPattern As String = Regex.Escape(sFind)
            If bWhole Then sPattern = "(?<![\w])" & sPattern & "(?![\w])"
            Dim re As New Regex(sPattern, If(bCase, RegexOptions.None, RegexOptions.IgnoreCase))
            Dim doc As _Document = oSel.Document
            Dim m As Match = re.Match(doc.Text, Math.Min(If(nReplace = 0, oSel.End, oSel.Start), doc.Text.Length))
            If Not m.Success AndAlso CInt(If(Wrap, Me.Wrap)) = WdFindWrap.wdFindContinue Then m = re.Match(doc.Text)
            If Not m.Success Then Return False
            If nReplace = 2 Then
                Dim hits As New List(Of Match)
                For Each mm As Match In re.Matches(doc.Text)
                    hits.Add(mm)
                Next
                For i As Integer = hits.Count - 1 To 0 Step -1
                    doc.ReplaceSpan(hits(i).Index, hits(i).Length, sReplace)
                Next
            ElseIf nReplace = 1 Then
                doc.ReplaceSpan(m.Index, m.Length, sReplace)
                oSel.Start = m.Index
                oSel.End = m.Index + sReplace.Length
            Else
                oSel.Start = m.Index
                oSel.End = m.Index + m.Length
            End If
            Return True
        End Function
    End Class

    Public Class DocumentProperty
        Private ReadOnly oOwner As DocumentProperties
        Public ReadOnly Property Name As String
        Public Property Value As Object

        Friend Sub New(ByVal owner As DocumentProperties, ByVal sName As String, ByVal oValue As Object)
            oOwner = owner
            Name = sName
            Value = oValue
        End Sub

        Public Sub Delete()
            oOwner.Items.Remove(Me)
        End Sub
    End Class

    ''' <summary>The document's custom properties: a small named-value collection.</summary>
    Public Class DocumentProperties
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of DocumentProperty)

        Default Public ReadOnly Property Item(ByVal Index As Object) As DocumentProperty
            Get
                For Each p As DocumentProperty In Items
                    If String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return p
                Next
                Throw New ArgumentException("No document property named " & CStr(Index))
            End Get
        End Property

        Public Function Add(ByVal Name As String, ByVal LinkToContent As Object, Optional ByVal Type As Object = Nothing, Optional ByVal Value As Object = Nothing) As DocumentProperty
            Dim p As New DocumentProperty(Me, Name, Value)
            Items.Add(p)
            Return p
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
    End Class

End Namespace
