' Holds one reference as a tagged "<MedCite>…</MedCite>" string, fills edit boxes from it,
' rebuilds the string from the boxes and writes it back into matching FS.CITE fields of the active
' Word document; a second tab shows PDFs in a browser with back/forward history. Setting sRef or
' calling ShowRefDetails loads a reference through UpdateRefMan, which also records the author,
' year and title that lblAU1_Click later uses to find that reference in the document's fields.
' Edits turn lblAU1 orange, and clicking it saves them. bSuppressColorChange keeps the loading
' code's own writes to the boxes from counting as edits.
Imports System.Text.RegularExpressions
Imports System.IO
Imports Microsoft.Office.Interop

Public Class RefMan

    ''' <summary>
    ''' Backing field for sRef. ShowRefDetails writes it directly, so no event is raised, and then
    ''' loads the boxes itself.
    ''' </summary>
    Private _sRef As String
    Public Event sRefChanged As EventHandler
    Dim bInternalChange As Boolean = True
    Private colorWindow As Color
    ''' <summary>
    ''' Author, year and title as of the last load or save, used as the key that finds this
    ''' reference among the document's citations.
    ''' </summary>
    Public sAU1 As String
    Public sYR As String
    Public sTI As String
    ''' <summary>
    ''' True only while UpdateRefMan fills the boxes, so rtbAU1_TextChanged does not mark the record
    ''' as edited.
    ''' </summary>
    Public bSuppressColorChange As Boolean = False

    ''' <summary>
    ''' PDF paths in viewing order. nHistoryPointer is the index of the one shown, and -1 while the
    ''' list is empty.
    ''' </summary>
    Public arrayHistory As New System.Collections.ArrayList
    Public nHistoryPointer As Integer = -1

    Public Property sRef() As String
        Get
            Return _sRef
        End Get
        Set(ByVal value As String)

            _sRef = value
            ' The string itself is passed as the sender, and sRef_changed receives it as the
            ' reference to load.
            RaiseEvent sRefChanged(_sRef, New EventArgs)
        End Set
    End Property

    Private Sub sRef_changed(ByVal sRef As String, ByVal e As System.EventArgs) Handles Me.sRefChanged
        UpdateRefMan(sRef)
    End Sub

    ''' <summary>
    ''' bHistory is True only for back/forward moves, so revisiting an entry neither appends it
    ''' again nor moves the pointer. A new PDF is appended after any later entries and becomes the
    ''' current one.
    ''' </summary>
    Public Sub ShowPDF(ByVal sPDF As String, ByVal sName As String, Optional ByVal bHistory As Boolean = False)
        Try


            ReferenceDetails.SelectedTab = ReferenceDetails.TabPages("tabpagePDF")
            WebBrowser1.Navigate(sPDF)
            If bHistory = False Then
                arrayHistory.Add(sPDF)
                nHistoryPointer = arrayHistory.Count - 1
            End If

            If sName <> "" Then 'If the user provided a file name use it (this will be used if we're showing a PDF from within the refman)
                lblFileName.Text = sName
            Else 'Otherwise, capture the path name and display. This should occur when this method was invoked from a click in a citation.
                ' Takes the text after the last backslash up to the first dot after it:
                ' "C:\Docs\Smith2001.pdf" gives "Smith2001", "a.b.pdf" gives "a", and a path with
                ' no backslash gives "".
                lblFileName.Text = Regex.Match(sPDF, ".*\\(.*?)\..*\z").Groups(1).Value
            End If
        Catch ex As Exception

        End Try

    End Sub


    Public Sub ShowRefDetails(ByRef sDB As String)
        ReferenceDetails.SelectedTab = ReferenceDetails.TabPages("TabPageRefDetails")
        _sRef = sDB
        UpdateRefMan(sDB)
    End Sub

    ''' <summary>
    ''' Does nothing but reset the label colour unless the text contains "/MedCite&gt;". The locals
    ''' shadow the fields of the same names, so the fields are set explicitly.
    ''' </summary>
    Public Sub UpdateRefMan(ByRef sRef As String)
        Dim sAU1 As String
        Dim sAUs As String
        Dim sYR As String
        Dim sTI As String
        Dim sNotes As String = ""
        Dim sAUsArray() As String

        If Regex.IsMatch(sRef, "/MedCite>") Then
            bInternalChange = False
            bSuppressColorChange = True
            ' Each greedy single-line (.*) runs to the last closing tag on the line. A missing tag
            ' yields "".
            sAU1 = Regex.Match(sRef, "<AU1>(.*)</AU1>").Groups(1).Value
            sYR = Regex.Match(sRef, "<YR>(.*)</YR>").Groups(1).Value
            Me.sYR = sYR
            sTI = Regex.Match(sRef, "<TI>(.*)</TI>").Groups(1).Value
            Me.sTI = sTI

            rtbVO.Text = Regex.Match(sRef, "<VO>(.*)</VO>").Groups(1).Value
            rtbPG.Text = Regex.Match(sRef, "<PG>(.*)</PG>").Groups(1).Value
            lblPMID.Text = Regex.Match(sRef, "<PMID>(.*)</PMID>").Groups(1).Value
            rtbJN.Text = Regex.Match(sRef, "<JN>(.*)</JN>").Groups(1).Value
            sNotes = Regex.Match(sRef, "<Notes>(.*)</Notes>").Groups(1).Value
            rtbHeadings.Text = Regex.Match(sRef, "<Head>(.*)</Head>").Groups(1).Value
            ' Notes are stored already RTF-escaped (see UpdateRef), so they are wrapped in a
            ' minimal RTF document at font size 18 half-points.
            rtbNotes.Rtf = "{\rtf1\ansi\fs18 " & sNotes & "}"
            ' Year first, then author, e.g. "2001Smith J". lblStudyName_DoubleClick uses this as a
            ' file name.
            lblStudyName.Text = sYR & sAU1

            sAUs = Regex.Match(sRef, "<AUS>(.*)</AUS>").Groups(1).Value
            rtbAU1.Text = sAU1
            Me.sAU1 = sAU1
            rtbTI.Text = sTI
            rtbYR.Text = sYR


            ' "<AU>Smith J</AU><AU>Doe A</AU>" becomes "Smith J" and "Doe A".
            sAUs = Regex.Replace(sAUs, "<AU>", "")
            ' An empty <AUS> splits into one empty string, leaving rtbAUs with a single blank
            ' line.
            sAUsArray = Regex.Split(Regex.Replace(sAUs, "</AU>$", ""), "</AU>")
            rtbAUs.Lines = sAUsArray

            bInternalChange = True
            bSuppressColorChange = False
            FormattedRef()
        End If
        ' AntiqueWhite means nothing is pending and orange means unsaved edits.
        lblAU1.BackColor = Color.AntiqueWhite
    End Sub

   

    ''' <summary>
    ''' Writes the tags in the order UpdateRefMan reads them. Every line of rtbAUs becomes an
    ''' &lt;AU&gt; element, blank lines included. The result is also handed to the add-in and
    ''' refreshes the preview.
    ''' </summary>
    Public Function UpdateRef() As String
        Dim sRef As String
        Dim sRTFNotes As String
        Dim sAU As String

        sRef = "<MedCite><AU1>" & rtbAU1.Text() & "</AU1><YR>" & rtbYR.Text & "</YR><AUS>"
        For Each sAU In rtbAUs.Lines
            sRef = sRef & "<AU>" & sAU & "</AU>"
        Next

        ' Backslashes and braces are escaped for the RTF the notes are loaded into, and line breaks
        ' become RTF "\par " so the notes stay on one line; the single-line (.*) patterns cannot
        ' read a value that spans lines.
        sRTFNotes = Regex.Replace(Regex.Replace(rtbNotes.Text(), "([\\{}])", "\$1"), "\n", "\par ")
        sRef = sRef & "</AUS><TI>" & rtbTI.Text & "</TI><JN>" & rtbJN.Text & "</JN><PG>" & rtbPG.Text & "</PG><PMID>" & lblPMID.Text & "</PMID><VO>" & rtbVO.Text & "</VO><Notes>" & sRTFNotes & "</Notes><Head>" & rtbHeadings.Text & "</Head></MedCite>"
        Globals.ThisAddIn.CitManReference = sRef
        FormattedRef()
        UpdateRef = sRef
        Return UpdateRef
    End Function

    Public Sub FormattedRef()

        ' Example: lines "Smith J." and "Doe A." lose the dot after each capital (and any
        ' following spaces), then commas, then newlines become commas, giving "Smith J,Doe A".
        ' Appending title "Heart." and journal "Lancet" with an empty volume gives "Smith J,Doe
        ' A.Heart..Lancet.;2001:5-9". The last replace keeps the second of two adjacent
        ' separators, giving "Smith J,Doe A.Heart.Lancet;2001:5-9".
        Dim sFootnote As String = Regex.Replace(rtbAUs.Text, "([A-Z])\. *", "$1")
        sFootnote = Regex.Replace(sFootnote, ",", "")
        sFootnote = Regex.Replace(sFootnote, vbLf, ",")
        sFootnote = sFootnote & "." & rtbTI.Text & "." & rtbJN.Text & "." & rtbVO.Text & ";" & rtbYR.Text & ":" & rtbPG.Text
        rtbFormatted.Text = Regex.Replace(sFootnote, "(\.|,)(\.|;)", "$2")

    End Sub


    ''' <summary>
    ''' Stretches the boxes to the control's width less 9. The notes box is resized only above 560
    ''' px high, since its height is the tab page height less 532.
    ''' </summary>
    Private Sub RefMan_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Dim X As Integer
        X = Me.Width - 9
        rtbTI.Width = X
        rtbVO.Width = X
        rtbJN.Width = X
        rtbFormatted.Width = X
        If Me.Height > 560 Then
            rtbNotes.Height = (ReferenceDetails.TabPages.Item(0).Height - 532)
        End If
        rtbNotes.Width = X
        rtbHeadings.Width = X
        rtbAUs.Width = X - 77
        lblPMID.Left = X - 60
    End Sub

    ''' <summary>
    ''' Passes the PMID to the add-in's SearchPubmed property.
    ''' </summary>
    Private Sub lblPMID_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPMID.DoubleClick
        Globals.ThisAddIn.SearchPubmed = lblPMID.Text
    End Sub

    ''' <summary>
    ''' One handler for every edit box. Any change outside a load marks the record as unsaved.
    ''' </summary>
    Private Sub rtbAU1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtbAU1.TextChanged, rtbTI.TextChanged, rtbVO.TextChanged, rtbYR.TextChanged, rtbPG.TextChanged, rtbJN.TextChanged, rtbAUs.TextChanged, rtbHeadings.TextChanged, rtbNotes.TextChanged
        If bSuppressColorChange = True Then Exit Sub
        lblAU1.BackColor = Color.Orange
    End Sub


    ''' <summary>
    ''' Saves the edits. The study name is refreshed even when an empty first author stops the save.
    ''' Each FS.CITE field holding a reference whose author, year and title equal the stored key
    ''' gets that reference replaced by the rebuilt one.
    ''' </summary>
    Public Sub lblAU1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAU1.Click
        Dim sNew As String
        Me.lblStudyName.Text = Me.rtbYR.Text & Me.rtbAU1.Text
        If rtbAU1.Text = "" Then Exit Sub
        sNew = UpdateRef()
        Dim oWord As Word.Application
        Dim oDoc As Word.Document
        Dim oField As Word.Field
        Dim sText As String = ""
        Dim bMatch As Boolean

        oWord = Globals.ThisAddIn.Application
        oDoc = oWord.ActiveDocument
        ' The stored first author is cut at its last comma, as each field's is below.
        Dim sAU1Cut As String = Regex.Replace(sAU1, "(.*),.*", "$1")
        If oDoc.Fields.Count <> 0 Then
            For Each oField In oDoc.Fields
                bMatch = False

                ' On a match the field code is rebuilt from this fixed prefix plus the MedCite
                ' blocks, so any other text in the old code is not carried over.
                Dim sCitationText As String = " ADDIN FS.CITE <FSCite>"
                Dim sFullRef As String
                sText = oField.Code.Text()

                If Regex.IsMatch(sText, ("FS.CITE")) And Regex.IsMatch(sText, "<MedCite") Then
                    ' Greedy, so one span covers every reference of a multi-reference citation.
                    sText = Regex.Match(sText, "(<MedCite.*</MedCite>)").Groups(1).Value
                    Dim sRefs() As String
                    ' The text starts with "<MedCite", so the first piece is empty and skipped.
                    ' The split removes the delimiter, and it is put back below.
                    sRefs = Regex.Split(sText, "<MedCite") 'Separates individual references within the citation
                    Dim nsAU1 As String
                    Dim nsTI As String
                    Dim nsYR As String

                    For Each sFullRef In sRefs
                        If sFullRef <> "" Then
                            sFullRef = "<MedCite" & sFullRef
                            'Need to test to see if this reference is the one we're updating
                            nsAU1 = Regex.Match(sFullRef, "<AU1>(.*)</AU1>").Groups(1).Value
                            If Regex.IsMatch(nsAU1, ",") Then
                                ' Greedy, so it cuts at the last comma: "Smith, J" becomes
                                ' "Smith".
                                nsAU1 = Regex.Match(nsAU1, "(.*),").Groups(1).Value
                            End If
                            nsYR = Regex.Match(sFullRef, "<YR>(.*)</YR>").Groups(1).Value
                            nsTI = Regex.Match(sFullRef, "<TI>(.*)</TI>").Groups(1).Value
                            ' Matching uses the values kept from the last load or save, not the
                            ' edited boxes, so a reference is still found after its author, year
                            ' or title has been changed here.
                            If nsYR = sYR And nsAU1 = sAU1Cut And nsTI = sTI Then
                                ' Only matching pieces are replaced. The others are appended
                                ' unchanged, keeping the citation's order.
                                sFullRef = UpdateRef()
                                bMatch = True
                            End If
                            sCitationText = sCitationText & sFullRef
                        End If
                    Next
                    sCitationText = sCitationText & "</FSCite>"
                    ' bMatch is reset for each field, so only fields that held this reference are
                    ' rewritten.
                    If bMatch = True Then
                        oField.Code.Text = sCitationText 'New code to insert into the citation.
                    End If

                End If
            Next
        End If
        ' The fields now hold the saved values, so the next edit finds them by these.
        Me.sAU1 = rtbAU1.Text
        Me.sYR = rtbYR.Text
        Me.sTI = rtbTI.Text
        lblAU1.BackColor = Color.AntiqueWhite
    End Sub

  
    ''' <summary>
    ''' Copies to the clipboard the path of the first subfolder of the document's folder whose name
    ''' starts with "Ref" (in any case), followed by the study name. If no such folder exists, only
    ''' the study name is copied.
    ''' </summary>
    Private Sub lblStudyName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblStudyName.DoubleClick
        Dim oDoc As Microsoft.Office.Interop.Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        Dim sPath As String = oDoc.Path
        Dim sRefPath As String = ""
        ' A document never saved has no folder, so it has no Ref subfolder either.
        Dim objSubdirectories As System.IO.DirectoryInfo() = {}
        If sPath <> "" Then objSubdirectories = New System.IO.DirectoryInfo(sPath).GetDirectories()
        Dim nCounter As Integer
        For nCounter = 0 To objSubdirectories.Length - 1
            If Regex.IsMatch(objSubdirectories(nCounter).Name, "^Ref", RegexOptions.IgnoreCase) Then
                sRefPath = objSubdirectories(nCounter).FullName() & "\"
                Exit For
            End If
        Next
        sRefPath = sRefPath & lblStudyName.Text
        System.Windows.Forms.Clipboard.SetText(sRefPath)
    End Sub

    ''' <summary>
    ''' Runs before the box pastes, so it pastes the rewritten text: "Smith J, Doe A" becomes two
    ''' lines, one author each. The clipboard keeps the rewritten text.
    ''' </summary>
    Private Sub rtbAUs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbAUs.KeyDown
        If e.KeyCode = Keys.V AndAlso (Control.ModifierKeys And Keys.Control) <> 0 Then
            Dim Val As String = Clipboard.GetText()
            Val = Regex.Replace(Val, "\r\n", " ")
            Val = Regex.Replace(Val, ", ", "," & vbNewLine)
            Clipboard.SetText(Val)
        End If
    End Sub

    ''' <summary>
    ''' Removes line breaks so a pasted title stays on one line, which the single-line tag patterns
    ''' need.
    ''' </summary>
    Private Sub rtbTI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbTI.KeyDown
        If e.KeyCode = Keys.V AndAlso (Control.ModifierKeys And Keys.Control) <> 0 Then
            Dim Val As String = Clipboard.GetText()
            Val = Regex.Replace(Val, "\r\n", "")
            Clipboard.SetText(Val)
        End If
    End Sub

   
    ''' <summary>
    ''' Navigates away from the PDF and resets the file label. The history is left as it is.
    ''' </summary>
    Private Sub lblClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblClose.Click
        Try
            WebBrowser1.Navigate("www.google.com")
            lblFileName.Text = "..."
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shared pressed look for the three navigation labels. sender is late-bound, so any control
    ''' with a backcolor works.
    ''' </summary>
    Private Sub lblClose_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblClose.MouseDown, lblBack.MouseDown, lblForward.MouseDown
        sender.backcolor = Color.OrangeRed
    End Sub

    Private Sub lblClose_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblClose.MouseUp, lblBack.MouseUp, lblForward.MouseUp
        sender.backcolor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Stops at the first entry, and at -1 when there is no history. Passing True keeps the move
    ''' from adding to the history.
    ''' </summary>
    Private Sub lblBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBack.Click
        Try
            If nHistoryPointer <= 0 Then Exit Sub
            nHistoryPointer = nHistoryPointer - 1
            ShowPDF(arrayHistory.Item(nHistoryPointer), "", True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stops at the last entry, which also covers an empty history.
    ''' </summary>
    Private Sub lblForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblForward.Click
        Try
            If nHistoryPointer >= arrayHistory.Count - 1 Then Exit Sub
            nHistoryPointer = nHistoryPointer + 1
            ShowPDF(arrayHistory.Item(nHistoryPointer), "", True)
        Catch ex As Exception

        End Try
    End Sub


End Class
