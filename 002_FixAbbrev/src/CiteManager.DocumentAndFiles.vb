' Links the citation fields in the active Word document to the reference list shown in
' clbDatabase. A field whose code matches sCITE & ".CITE" and contains "<MedCite" is split into
' one chunk per reference. Those chunks either highlight matching list rows (HighlightDoc2DB calls
' HighlightRefInDB) or go to AddRef2DBList, whose returned sDB entry is written back into the
' field. Save writes a settings line plus the non-empty sDB entries to a .txt file next to the
' document and records the file's base name in the "FSCiteFileName" custom property. Load reads
' that property, or falls back to the document name, and ImportReferenceFile replays the file
' through AddRef2DBList. The PubMed button adds references from the add-in's PubMed selection or
' from clipboard text.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word
Imports System.Net
Imports System.IO.Directory


Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Clears the highlight on every row first, so that only references cited in the current
    ''' selection end up highlighted.
    ''' </summary>
    Public Sub HighlightDoc2DB()
        Try
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                clbDatabase.SetProperty(i, pHighlight, 0)
            Next
            bItemSelectedToMerge = False

            Dim sel As Selection = Globals.ThisAddIn.Application.Selection

            ' With no fields in the selection, the list is left with no highlights at all.
            If sel.Fields.Count = 0 Then Exit Sub


            Dim jFld As Field
            Dim sAU1, sYear As String, sCode As String = "", sTI As String
            For Each jFld In sel.Fields
                If IsNothing(jFld.Code.Text) = False Then
                    sCode = jFld.Code.Text
                    If Regex.IsMatch(sCode, sCITE & ".CITE") Then
                        If Regex.IsMatch(sCode, "<MedCite") Then
                            ' Keeps the text from the first "<MedCite" onward. Splitting on
                            ' "<MedCite" then gives one chunk per reference, and the empty chunk
                            ' before the first marker is skipped below.
                            sCode = Regex.Match(sCode, "(<MedCite.*)").Groups(1).Value
                            For Each sRefs As String In Regex.Split(sCode, "<MedCite")
                                If sRefs <> "" Then
                                    sAU1 = Regex.Match(sRefs, "<AU1>(.*)</AU1>").Groups(1).Value
                                    If Regex.IsMatch(sAU1, ",") Then
                                        ' Keeps the text before the last comma, so "Smith, J"
                                        ' becomes "Smith", which is the author form used in the
                                        ' list text.
                                        sAU1 = Regex.Match(sAU1, "(.*),").Groups(1).Value
                                    End If
                                    sYear = Regex.Match(sRefs, "<YR>(.*)</YR>").Groups(1).Value
                                    sTI = Regex.Match(sRefs, "<TI>(.*)</TI>").Groups(1).Value
                                    ' Each reference is looked up separately, and a row matched by
                                    ' several references is simply highlighted again.
                                    HighlightRefInDB(sAU1, sYear, sTI)
                                End If
                            Next
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' An exception ends the whole scan, but rows that are already highlighted stay
            ' highlighted.
            MyLog("Error..HighlightDoc2DB")
        End Try
    End Sub


    ''' <summary>
    ''' Builds a key such as "[2010 Smith] Title" and highlights every row whose displayed text
    ''' contains it as a substring, so more than one row can match.
    ''' </summary>
    Public Sub HighlightRefInDB(sAU1 As String, sYR As String, sTI As String)
        Dim sRef As String
        Try
            sRef = "[" & sYR & " " & sAU1 & "] " & sTI
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                Dim tmp As String = clbDatabase.GetText(i)
                If InStr(tmp, sRef) <> 0 Then
                    clbDatabase.SetProperty(i, pHighlight, cHighlight)
                End If
            Next
        Catch ex As Exception
            MyLog("Error..HighlightRefInDB")
        End Try
    End Sub


    ''' <summary>
    '''  identify references in word document to references in the reference resale (label)
    ''' label as green (checked) if references exist in both document and database (need to call
    ''' FillReferenceList() first before call this function)
    ''' </summary>
    Private Sub GetReferencesFromDocumentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetReferencesFromDocumentToolStripMenuItem.Click
        ' Passes the current track-changes state so that GetReferencesFromDocument can restore it
        ' after rewriting fields, then refreshes the list.
        GetReferencesFromDocument(Globals.ThisAddIn.Application.ActiveDocument.TrackRevisions)
        tsbRefresh.PerformClick()
    End Sub


    Public Sub GetReferencesFromDocument(ByVal _bTrackRev As Boolean)
        Dim fDoc As Application = Globals.ThisAddIn.Application
        Dim dDoc As Document = fDoc.ActiveDocument
        ' Tracking is switched off so the field-code rewrites are not recorded as revisions. The
        ' Finally block restores the passed-in state, even on the early Exit Sub or on an error.
        dDoc.TrackRevisions = False
        Try
            Dim sLine As String = "", sAddinOld As String
            Dim bModified As Boolean, bNumberDB_Update As Boolean
            Dim iref As Integer
            If dDoc.Fields.Count = 0 Then
                Exit Sub
            End If
            Dim aString(50) As String

            bNumberDB_Update = False
            Dim jFld As Field
            For Each jFld In dDoc.Fields
                If IsNothing(jFld.Code.Text) = False Then
                    bModified = False
                    ' Each field's code is rebuilt from this fixed prefix plus its reference
                    ' chunks, closed with "</FSCite>".
                    sAddinOld = " ADDIN FS.CITE <FSCite>"
                    sLine = jFld.Code.Text
                    If Regex.IsMatch(sLine, sCITE & ".CITE") Then
                        If Regex.IsMatch(sLine, "<MedCite") Then
                            ' Unlike HighlightDoc2DB, this pattern needs a closing "</MedCite>",
                            ' so any text after the last closing tag is dropped.
                            sLine = Regex.Match(sLine, "(<MedCite.*</MedCite>)").Groups(1).Value
                            For Each sRef As String In Regex.Split(sLine, "<MedCite")
                                If sRef <> "" Then
                                    ' A non-negative index replaces the chunk with the stored sDB
                                    ' text. For -1, the chunk is kept as it was, with the
                                    ' "<MedCite" that Split removed put back in front.
                                    iref = AddRef2DBList(sRef, 0, "")
                                    If iref > -1 Then
                                        sAddinOld &= sDB(iref)
                                        bModified = True
                                    Else
                                        sAddinOld += "<MedCite" & sRef
                                    End If
                                End If
                            Next
                            sAddinOld += "</FSCite>"
                            ' The field code is only written when at least one chunk was found in
                            ' the list; otherwise the field stays untouched.
                            If bModified Then
                                jFld.Code.Text = sAddinOld
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception    'Catches any general Exception
            MyLog("Error..GetReferencesFromDocumentToolStripMenuItem_Click")
        Finally
            dDoc.TrackRevisions = _bTrackRev
        End Try
    End Sub


    ''' <summary>
    ''' store reference information to current document for later citation manager formatting
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSave.Click
        Dim fDoc As Application = Globals.ThisAddIn.Application
        Dim dDoc As Document = fDoc.ActiveDocument
        Try
            ' Removes any existing FSCiteFileName property so it can be added fresh below; any
            ' error here is ignored.
            For Each prop As Object In dDoc.CustomDocumentProperties
                If prop.name = "FSCiteFileName" Then
                    dDoc.CustomDocumentProperties("FSCiteFileName").delete()
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        'save settings to %eol%sDB
        Try
            Dim iLine, iLines As Integer
            ' If the list is empty or the document has never been saved, nothing is written, and
            ' the property deleted above stays deleted.
            If clbDatabase.Items.Count = 0 Then Exit Sub  'make sure there's something to save
            Dim strPath As String
            strPath = Globals.ThisAddIn.Application.ActiveDocument.Path
            If strPath = "" Then Exit Sub
            Dim stmp As String = Globals.ThisAddIn.Application.ActiveDocument.Name
            ' The lazy match keeps the name up to its first dot, so "Paper.v2.docx" gives "Paper".
            Dim sCiteFN As String = Regex.Match(stmp, "(.*?)\.").Groups(1).Value
            Try
                ' Type 4 is the Office string property type, and it stores the base name that
                ' btnLoad_Click reads back.
                dDoc.CustomDocumentProperties.add("FSCiteFileName", 0, 4, sCiteFN)
            Catch ex As Exception
                MyLog("Error...btnSave_Click [cannot add FSCiteFileName]")
            End Try

            sCiteFN = strPath & "\" & sCiteFN & ".txt"
            Dim fi As FileInfo = New FileInfo(sCiteFN)
            ' Any earlier file is deleted, so the file is rewritten in full each time.
            If fi.Exists Then
                fi.Delete()
            End If
            Dim sValue As String = "<Settings><Format>" & cmbCitationFormat.Text
            iLines = tbCitationFormat.Lines.Count - 1
            If iLines > 3 Then iLines = 3
            If iLines < 0 Then
                sValue += "{}"
            Else
                For iLine = 0 To iLines
                    sValue += "{" & tbCitationFormat.Lines(iLine) & "}"
                Next
            End If
            sValue += "</Format><Settings>"
            Using outputFile As StreamWriter = New StreamWriter(sCiteFN)
                outputFile.WriteLine(sValue)
                ' Walks sDB by the list's item count and skips empty entries, so sDB must have at
                ' least as many entries as the list.
                For iLine = 0 To Me.clbDatabase.Items.Count - 1
                    If sDB.Item(iLine) <> "" Then outputFile.WriteLine(sDB.Item(iLine))
                Next
                outputFile.Close()
            End Using

        Catch ex As Exception
            MyLog("error..btnSave_Click")
        End Try
    End Sub


    ''' <summary>
    ''' load reference information from file to citation manager
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLoad.Click
        Dim fDoc As Application = Globals.ThisAddIn.Application
        Dim dDoc As Document = fDoc.ActiveDocument
        Try
            Dim sLine, sCiteFN, sPath As String
            Dim prop As Object
            sPath = Globals.ThisAddIn.Application.ActiveDocument.Path
            If sPath = "" Then Exit Sub
            sLine = ""
            sCiteFN = ""
            Dim bGetProperty As Boolean = False
            Try
                For Each prop In dDoc.CustomDocumentProperties
                    If prop.name = "FSCiteFileName" Then
                        ' The stored value is a base name, and the .txt extension is added to it.
                        sLine = dDoc.CustomDocumentProperties("FSCiteFileName").value
                        sCiteFN = sPath & "\" & sLine & ".txt"
                        bGetProperty = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try
            ' Without the property, the same first-dot rule as Save is applied to the document
            ' name, so files saved under that name still load.
            If Not bGetProperty Then
                'get docName
                sLine = Globals.ThisAddIn.Application.ActiveDocument.Name
                sCiteFN = sPath & "\" & Regex.Match(sLine, "(.*?)\.").Groups(1).Value & ".txt"
            End If
            ' If the file is missing, nothing is imported and the list is only refreshed in
            ' Finally.
            If File.Exists(sCiteFN) Then
                ImportReferenceFile(sCiteFN)
            End If
        Catch ex As Exception
            MyLog("error..btnLoad_Click")
        Finally
            Me.clbDatabase.Refresh()
        End Try
    End Sub


    Public Sub ImportReferenceFile(ByRef sFN As String)

        Dim j, cnt As Integer
        ' Records the item count before importing; highlights are cleared afterwards only when the
        ' list started out empty.
        j = clbDatabase.Items.Count

        Try
            ' Holds repainting during the bulk adds. Finally releases the hold and refreshes, even
            ' if the read fails.
            clbDatabase.bHoldRefresh = True

            Dim sTmp As String = "", sLine As String
            Using sr As StreamReader = New StreamReader(sFN)
                sTmp = sr.ReadLine
                'read settings section
                If Regex.IsMatch(sTmp, "<Settings>.*<Settings>") Then
                    If Regex.IsMatch(sTmp, "<Format>(.*)</Format>") Then
                        sTmp = Regex.Match(sTmp, "<Format>(.*)</Format>").Groups(1).Value
                        sLine = Regex.Match(sTmp, "(.*?){").Groups(1).Value
                        cmbCitationFormat.Text = sLine
                    End If
                End If
                'read data
                While Not sr.EndOfStream
                    sTmp = sr.ReadLine
                    ' Every later line, blanks included, goes to AddRef2DBList, and its returned
                    ' index is ignored.
                    AddRef2DBList(sTmp, 0, "")
                End While
                sr.Close()
            End Using
        Catch ex As Exception
            MyLog("Error..ImportReferenceFile")
        Finally
            clbDatabase.bHoldRefresh = False
            tsbRefresh.PerformClick()
        End Try

        Try
            If j = 0 Then
                For cnt = 0 To clbDatabase.Items.Count - 1
                    clbDatabase.SetProperty(cnt, pHighlight, 0)
                Next
            End If
        Catch ex As Exception
            MyLog("Error..ImportReferenceFile2")
        End Try
    End Sub


    ''' <summary>
    ''' add selected references in word document to citation manager
    ''' select one or more references in word document, then click on pubmed to label 
    ''' it/them as green (checked)
    ''' </summary>
    Private Sub btnPMID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPMID.Click
        Try
            Dim sRef As String
            For i As Integer = 0 To clbDatabase.Items.Count - 1
                sRef = clbDatabase.GetText(i)
                ' Removes a leading "digits-" prefix and every "<...>-" tag prefix, so "12-[2010
                ' Smith] T" is shown as "[2010 Smith] T".
                sRef = Regex.Replace(sRef, "^\d+-", "")
                sRef = Regex.Replace(sRef, "<.*?>-", "")
                clbDatabase.SetText(i, sRef)
            Next

            sRef = Globals.ThisAddIn.PubmedSelectedText
            ' A selection that starts with 5 to 11 digits is treated as PubMed IDs.
            If Regex.IsMatch(sRef, "^(\d{5,11})") Then 'pubmedID
                Dim iref As Integer, cnt As Integer = Globals.ThisAddIn.PubmedRefCount
                ' Copies the add-in's references into a 1-based array; index 0 is never used.
                Dim aString(cnt) As String, iiRef As Integer
                For iiRef = 1 To cnt
                    aString(iiRef) = Globals.ThisAddIn.PubmedRefs(iiRef)
                Next
                Try
                    ' Multiline lets ^ match at each line start, so each line beginning with an ID
                    ' is looked up. Exit For adds only the first reference whose <PMID> matches
                    ' that ID exactly.
                    Dim rgxPMID As New Regex("^(\d{5,11})", RegexOptions.Multiline)
                    Dim m As Match = rgxPMID.Match(sRef)
                    While m.Success
                        For iref = 1 To cnt
                            ' The reference whose PMID is that ID is added.
                            If Regex.IsMatch(aString(iref), "<PMID>" & m.Groups(1).Value & "</PMID>") Then
                                AddRef2DBList(aString(iref), 0, "")
                                Exit For
                            End If
                        Next
                        m = m.NextMatch
                    End While
                    ' The PubMed selection is cleared after all IDs are processed. Only
                    ' ArgumentException is swallowed here; other errors reach the outer handler.
                    Globals.ThisAddIn.DeselectPubmed()
                Catch ex As ArgumentException
                End Try

            Else
                'check and try to add pubmedLink or Pubmed URL link
                sRef = System.Windows.Forms.Clipboard.GetText()
                ' A bare ID on the clipboard, or a PubMed URL such as ".../pubmed/12345678", gives
                ' the ID passed to PastePubmedLink.
                If Regex.IsMatch(sRef, "^(\d{5,11})") Then 'pubmedID
                    PastePubmedLink(sRef, -1)
                ElseIf Regex.IsMatch(sRef, "http://www\.ncbi\.nlm\.nih\.gov/pubmed/(\d+)") Then  'url link
                    PastePubmedLink(Regex.Match(sRef, "http://www\.ncbi\.nlm\.nih\.gov/pubmed/(\d+)").Groups(1).Value, -1)
                ElseIf Regex.IsMatch(sRef, "^http") Then
                    Dim sMarker As String = "http://www\.ncbi\.nlm\.nih\.gov/pubmed/(\d+)"
                    Try
                        Dim httprequest As HttpWebRequest = WebRequest.Create(sRef)
                        ' The setting is read as seconds and converted to milliseconds, so "5"
                        ' becomes 5000; a non-numeric value gives 0.
                        httprequest.Timeout = Int(Val(My.Settings.WebTimeOut) * 1000)
                        Dim httpResponse As HttpWebResponse = httprequest.GetResponse
                        ' After the response arrives, this pacing sequence runs in order:
                        ' LoopTillPubmedGreen, the timer start, the timestamp, and clearing
                        ' bPubmedGreen.
                        LoopTillPubmedGreen()
                        TimerPubmed3perS.Start()
                        timeLastPubmedCall = Now

                        Dim sr As New IO.StreamReader(httpResponse.GetResponseStream)
                        bPubmedGreen = False
                        Dim sInput As String = sr.ReadToEnd
                        httpResponse.Close()
                        ' Line breaks are removed before the case-insensitive search, and only the
                        ' first matching ID is used.
                        sInput = Regex.Replace(sInput, "\r|\n", "")
                        Dim sTarget As String = Regex.Match(sInput, sMarker, RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value
                        If sTarget <> "" Then
                            PastePubmedLink(sTarget, -1)
                        End If
                    Catch ex1 As Exception
                    Finally
                    End Try
                End If
            End If
        Catch ex As Exception
            MyLog("Error...btnPMID_Click")
        End Try

    End Sub



End Class
