' Finds, downloads and opens full-text PDFs for the references listed in the pane, and rewrites
' citation fields in the active Word document when a stored reference changes. CheckFreeFullText
' walks a snapshot of the list and calls FindOnePDF for each entry. FindOnePDF follows links from
' a PubMed record page with GetTextFromURL and saves the PDF with DownloadFile into the folder
' that GetPDFandFolderPath finds or creates beside the saved document. A list index always points
' at the matching entry in sDB. Work running off the pane's thread reaches the list and the log
' through Me.Invoke, using delegate fields that each method assigns when it starts. The two
' UpdateRefInDocument methods rebuild FS.CITE field codes, swapping one MedCite entry for the
' current sDB text.
Imports System.Threading
Imports System.Text
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region "PDF Download"


    ''' <summary>
    ''' Searches every entry whose pPDF is 0, or only those highlighted with cHighlight when
    ''' bCheckOnlySelected is set. A result of 1 (downloaded) or 2 (already on disk) marks pPDF as 1
    ''' on the live list. It does this only while the live text at the same index still equals the
    ''' snapshot text. After the first mismatch no further entries are marked, and
    ''' CompleteCheckingFreePDF runs once at the end.
    ''' </summary>
    Public Sub CheckFreeFullText()
        Try
            ' The delegates are assigned again on each run; they are the targets that the
            ' Me.Invoke calls below and in the helper methods use.
            oCheckFiles = New CheckFiles(AddressOf CheckPDFFiles)
            ooCompleteCheckingFreePDF = New oCompleteCheckingFreePDF(AddressOf CompleteCheckingFreePDF)
            ooMyLog = New oMyLog(AddressOf MyLog)
            ooCLBSetProperty = New oCLBSetProperty(AddressOf CLBSetProperty)
            ' With the list's icons off, CheckPDFFiles runs first with 0 on the pane's thread,
            ' before any search.
            If Me.clbDatabase.IconsOn = False Then Me.Invoke(oCheckFiles, 0)

            Dim spath, sFullPath As String

            spath = ""
            sFullPath = ""
            ' Both paths come back by reference. sFullPath stays empty only when the document was
            ' never saved or the helper failed, and the run then stops here.
            GetPDFandFolderPath(spath, sFullPath) 'path to PDF folder
            If sFullPath = "" Then Exit Sub
            Dim bFlag As Boolean
            bFlag = False

            Try
                ' Items and sDB are copied on the pane's thread before the loop, so this thread and
                ' FindOnePDF read stable data by index while the live list may change. Both copies
                ' start with the live list's indexes.
                Dim CLB As New CustomCheckedListBox
                Dim DB As New ArrayList
                Me.Invoke(New MethodInvoker(Sub()
                                                For Each oCLBi In clbDatabase.Items()
                                                    CLB.Items.Add(oCLBi)
                                                Next
                                                For Each oCLBi In sDB
                                                    DB.Add(oCLBi)
                                                Next
                                            End Sub))
                Dim x As Integer
                For x = 0 To CLB.Items.Count() - 1

                    ' An entry whose pPDF is already 1 is skipped, so repeated runs only search
                    ' entries not yet marked.
                    If CLB.GetProperty(x, pPDF) = 0 Then
                        Dim nStatusFound As Byte = 0
                        If bCheckOnlySelected = True Then
                            If CLB.GetProperty(x, pHighlight) = cHighlight Then
                                nStatusFound = FindOnePDF(x, spath, sFullPath, CLB, DB)
                            End If
                        Else
                            nStatusFound = FindOnePDF(x, spath, sFullPath, CLB, DB)
                        End If
                        ' Once bFlag is set, no later entry is marked, although the loop still
                        ' searches the rest of the list.
                        If nStatusFound > 0 AndAlso bFlag = False Then
                            ' The Func reads the live text on the pane's thread. If an entry was
                            ' inserted or removed during the run, index x now holds different
                            ' text, so the mark would land on the wrong reference and is withheld.
                            If Me.Invoke(New Func(Of String)(Function() clbDatabase.GetText(x))) = CLB.GetText(x) Then
                                Me.Invoke(ooCLBSetProperty, x, pPDF, CByte(1))
                            Else
                                bFlag = True
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ' An error here ends the loop, but the bFlag check below still runs.
                MyLog("Error...CheckFreeFullText_1")
            End Try
            If bFlag = True Then Me.Invoke(ooCompleteCheckingFreePDF)

        Catch ex As Exception
            Me.Invoke(ooMyLog, "Error...CheckFreeFullText")

        End Try
    End Sub

    ''' <summary>
    ''' Target of ooCLBSetProperty, so a call from another thread can set a property on the live
    ''' list through Invoke.
    ''' </summary>
    Public Sub CLBSetProperty(nIndex As Integer, nProp As Integer, bVal As Byte)
        clbDatabase.SetProperty(nIndex, nProp, bVal)
    End Sub

    ''' <summary>
    ''' sPath gets the document's folder. sFullPath gets the first subfolder whose name starts with
    ''' "ref" in any case, such as "References" or "refs". If no such folder exists, a "References"
    ''' folder is created there. For an unsaved document a message is shown and sFullPath is left as
    ''' the caller passed it.
    ''' </summary>
    Public Sub GetPDFandFolderPath(ByRef sPath As String, ByRef sFullPath As String)
        Try
            ooMyLog = New oMyLog(AddressOf MyLog)
            Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument

            sPath = doc.Path

            If sPath = "" Then
                MsgBox("Please save the file first")
                Exit Sub
            End If

            Dim dir2 As New System.IO.DirectoryInfo(sPath)
            Dim dirs() As System.IO.DirectoryInfo
            dirs = dir2.GetDirectories

            Dim bRef As Boolean
            bRef = False
            Dim i As Integer
            For i = 0 To dirs.Length - 1 'loop through all folders in folder path
                If System.Text.RegularExpressions.Regex.IsMatch(dirs(i).Name, "^ref", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    sFullPath = dirs(i).FullName
                    bRef = True
                    Exit For
                End If
            Next
            If bRef = False Then
                ' sFullPath is set before Create is tried, so the caller gets this path even if
                ' creating the folder throws. DirectoryInfo.Create does nothing when the folder
                ' already exists.
                sFullPath = sPath & "\References"
                Dim dir3 As New System.IO.DirectoryInfo(sFullPath)
                Try
                    dir3.Create()
                Catch
                    Exit Sub
                End Try
            End If
        Catch ex As Exception
            Me.Invoke(ooMyLog, "Error...GetPDFandFolderPath")

        End Try
    End Sub

    ''' <summary>
    ''' Returns 0, 1 or 2 as listed below, reading the entry's text from the snapshot CLB and its
    ''' record from DB by the same index. While the search runs, the entry's highlight is set to 1
    ''' and ends at 2, 3 or 4. Three kinds of page are tried for a PDF link, and the first match
    ''' decides.
    ''' </summary>
    Public Function FindOnePDF(nIndex As Integer, ByRef sPath As String, ByRef sFullPath As String, ByRef CLB As CustomCheckedListBox, ByRef DB As ArrayList) As Byte
        Dim nStatusFound As Byte = 0 '0 not found, 1 found and downloaded, 2 already exists
        Try
            ooCLBDatabaseSetProperty = New oCLBDatabaseSetProperty(AddressOf CLBDatabaseSetProperty)
            ooMyLog = New oMyLog(AddressOf MyLog)
            ' Headings return 0 right away, and their highlight is left as it was.
            If CLB.GetProperty(nIndex, pNotHeading) <> 1 Then Exit Function
            ' The record must hold a PMID of 4 to 9 digits. For example, "<PMID>123</PMID>" is
            ' rejected and shows "No PMID".
            If System.Text.RegularExpressions.Regex.IsMatch(DB(nIndex), "<PMID>\d{4,9}</PMID>") = False Then  'no pmid
                Msg.Text = "No PMID"
                Exit Function
            End If

            Me.Invoke(ooCLBDatabaseSetProperty, nIndex, pHighlight, 1, CLB)

            Dim sName As String
            Dim sSelect As String
            Dim refText As String 'reference in Reference list
            refText = CLB.GetText(nIndex)
            sName = refText
            ' The name is the first bracketed text with spaces removed. For example, "12-[Smith
            ' 2001] Title" gives "Smith 2001" and then "Smith2001".
            sName = System.Text.RegularExpressions.Regex.Match(sName, "\[(.*?)\]").Groups(1).Value
            sName = System.Text.RegularExpressions.Regex.Replace(sName, " *", "") 'reference name


            ' A leading number or tag followed by "-[" or "-<" is captured and stripped. For
            ' example, "12-[Smith2001] Title" leaves sSelect "12" and refText "[Smith2001] Title".
            sSelect = System.Text.RegularExpressions.Regex.Match(refText, "(\d+|<.*>)-(<|\[)").Groups(1).Value
            refText = System.Text.RegularExpressions.Regex.Replace(refText, "(\d+|<.*>)-(<|\[)", "$2")
            ' The existing-file check uses the document folder sPath, not the reference folder
            ' sFullPath.
            If findPDF(sName, sPath, False, "", False) Then 'existing pdf
                nStatusFound = 2

            Else
                Dim sPMID As String
                sPMID = System.Text.RegularExpressions.Regex.Match(DB(nIndex), "<PMID>(\d{4,9})</PMID>").Groups(1).Value
                Dim sstring As String
                sstring = "http://www.ncbi.nlm.nih.gov/pubmed/" & sPMID

                Dim sRegex As String
                ' Captures the first href whose value has 1 to 40 characters before "PrId".
                sRegex = "href=""(.{1,40}PrId.*?)"""
                ' On return, sstring holds the captured href, or "" when nothing matched or the
                ' request failed; refText holds the page source.
                GetTextFromURL(sstring, refText, sRegex) ' get variable part of link
                If sstring <> "" Then
                    ' The href comes from HTML source, where & is written as &amp;.
                    sstring = System.Text.RegularExpressions.Regex.Replace(sstring, "&amp;", "&")
                    ' The captured href is relative, so the site root is put in front of it.
                    sstring = "http://www.ncbi.nlm.nih.gov" & sstring 'full link to main site

                    ' An empty pattern leaves sstring as it is; only the page source in refText is
                    ' refreshed.
                    GetTextFromURL(sstring, refText, "")
                    ' Branches are tried in this order; the first takes a content="....pdf" attribute.
                    If System.Text.RegularExpressions.Regex.IsMatch(refText, "content=""(.{1,100}\.pdf)""", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline) Then
                        sRegex = "content=""(.{1,100}\.pdf)"""
                        sstring = System.Text.RegularExpressions.Regex.Match(refText, sRegex, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
                    ElseIf System.Text.RegularExpressions.Regex.IsMatch(refText, "(http://www.sciencedirect.com)") Then
                        sRegex = "value=""(http://www.sciencedirect.com.*?)"""
                        sstring = System.Text.RegularExpressions.Regex.Match(refText, sRegex, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value

                        If sstring <> "" Then
                            sRegex = "<a href=""(http://www.sciencedirect.com/science\?_ob=MImg.*?pdf)"""
                            GetTextFromURL(sstring, refText, sRegex)
                        Else
                            sstring = ""
                        End If

                    ElseIf System.Text.RegularExpressions.Regex.IsMatch(refText, "PDFSTART") Then
                        sRegex = "href=""(.{1,40}PDFSTART)"""
                        sstring = System.Text.RegularExpressions.Regex.Match(refText, sRegex, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
                        sstring = "http://www3.interscience.wiley.com" & sstring
                        sRegex = "src=""(http.*?pdf)"""
                        GetTextFromURL(sstring, refText, sRegex)
                    Else
                        sstring = ""
                    End If
                    If sstring <> "" Then
                        Try
                            ' The file is named from the first bracket pair, as the existing-file
                            ' check names it.
                            sName = System.Text.RegularExpressions.Regex.Match(CLB.GetText(nIndex), "\[(.*?)\]").Groups(1).Value
                            sName = System.Text.RegularExpressions.Regex.Replace(sName, " *", "") & ".pdf"
                            ' For example, "[Smith 2001]" is saved as sFullPath &
                            ' "\Smith2001.pdf".
                            sName = sFullPath & "\" & sName
                            ' DownloadFile reports no outcome, so status 1 means the file was
                            ' written.
                            DownloadFile(sstring, sName)
                            If IO.File.Exists(sName) Then nStatusFound = 1
                            Exit Try
                        Catch ex As Exception
                            Me.Invoke(ooMyLog, "Error...FindOnePDF..PDF download")
                        End Try

                    End If
                End If
            End If


            ' Property 4 ends as 2 after a download, 3 when the file already existed and 4 when
            ' nothing was found; 1 is set while the search runs. The status is returned.
            If nStatusFound = 1 Then
                Me.Invoke(ooCLBDatabaseSetProperty, nIndex, pHighlight, 2, CLB) 'clear search icon
                Me.Invoke(ooCLBDatabaseSetProperty, nIndex, pPDF, 1, CLB) 'has full text cache
            ElseIf nStatusFound = 2 Then
                Me.Invoke(ooCLBDatabaseSetProperty, nIndex, pHighlight, 3, CLB)  'file exist in pdf folder
            Else
                Me.Invoke(ooCLBDatabaseSetProperty, nIndex, pHighlight, 4, CLB) 'not found
            End If
        Catch ex As Exception
            ' An error after the search has started leaves the highlight at 1, and the status
            ' reached so far is returned.
            Me.Invoke(ooMyLog, "Error...FindOnePDF")
        End Try
        Return nStatusFound
    End Function

    ''' <summary>
    ''' Fetches sURL and puts the whole response text in sText. With a pattern given, sURL is
    ''' replaced by the pattern's first group, or by "" when it does not match. On any error both
    ''' are set to "". The timeout setting is in seconds: "30" gives 30000 ms and "2.5" gives 2500
    ''' ms, while a non-numeric value gives 0.
    ''' </summary>
    Public Sub GetTextFromURL(ByRef sURL As String, ByRef sText As String, sRegex As String)
        Dim http As System.Net.HttpWebRequest
        Dim httpResponse As System.Net.HttpWebResponse
        Dim mySR As IO.StreamReader
        Try
            ooMyLog = New oMyLog(AddressOf MyLog)

            http = DirectCast(System.Net.WebRequest.Create(sURL), System.Net.HttpWebRequest)


            http.Timeout = Int(Val(My.Settings.PDFDownloadTimeOut) * 1000)

            httpResponse = DirectCast(http.GetResponse(), System.Net.HttpWebResponse)

            ' Calls are paced: the code waits until bPubmedGreen allows a call, starts the timer,
            ' records the time and clears the flag. The next call therefore waits again, and this
            ' wait comes after the response has arrived.
            LoopTillPubmedGreen()
            Me.Invoke(New MethodInvoker(AddressOf TimerPubmed3perS.Start)) ' on the pane's thread, from the PDF thread too
            timeLastPubmedCall = Now
            mySR = New IO.StreamReader(httpResponse.GetResponseStream)
            bPubmedGreen = False

            Dim cookiejar As System.Net.CookieContainer = New System.Net.CookieContainer
            http.CookieContainer = cookiejar

            For Each cookie As System.Net.Cookie In httpResponse.Cookies
                cookiejar.Add(cookie)
            Next

            sText = mySR.ReadToEnd
            ' A newline followed by six spaces becomes one space, so markup wrapped onto indented
            ' lines can be matched by the single-line patterns.
            sText = System.Text.RegularExpressions.Regex.Replace(sText, "\n      ", " ")
            If sRegex <> "" Then
                sURL = System.Text.RegularExpressions.Regex.Match(sText, sRegex, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
            End If

        Catch ex As Exception
            sText = ""
            sURL = ""
            Me.Invoke(ooMyLog, "Error...GetTextFromURL")
        Finally
            ' The response is closed on both success and error.
            If httpResponse IsNot Nothing Then httpResponse.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the response to sFileName only when its ContentType is exactly "application/pdf". For
    ''' any other type nothing is written, so the caller's File.Exists check stays false.
    ''' FileMode.Create overwrites a file of the same name, and the body is copied in 256-byte
    ''' chunks until Read returns 0.
    ''' </summary>
    Public Sub DownloadFile(ByVal sURL As String, ByVal sFileName As String)
        Dim httpResponse As System.Net.HttpWebResponse
        Dim fs As IO.FileStream
        Try
            Const ChunkSize As Integer = 256
            ooMyLog = New oMyLog(AddressOf MyLog)
            Dim http As System.Net.HttpWebRequest
            Dim stream As IO.Stream
            Dim buffer As Byte()

            Dim size As Integer
            http = System.Net.WebRequest.Create(sURL)


            Dim cookiejar As System.Net.CookieContainer = New System.Net.CookieContainer
            http.CookieContainer = cookiejar
            http.Timeout = Int(Val(My.Settings.PDFDownloadTimeOut) * 1000)

            httpResponse = DirectCast(http.GetResponse(), System.Net.HttpWebResponse)

            If httpResponse.ContentType = "application/pdf" Then
                stream = httpResponse.GetResponseStream
                fs = New IO.FileStream(sFileName, IO.FileMode.Create)
                ReDim buffer(ChunkSize - 1)
                size = stream.Read(buffer, 0, buffer.Length)


                For Each cookie As System.Net.Cookie In httpResponse.Cookies
                    cookiejar.Add(cookie)
                Next

                While size > 0
                    fs.Write(buffer, 0, size)
                    size = stream.Read(buffer, 0, buffer.Length)
                End While

                fs.Close()
            End If

        Catch ex As Exception
            Me.Invoke(ooMyLog, "Error...DownloadFile")
        Finally
            If fs IsNot Nothing Then fs.Close()
            If httpResponse IsNot Nothing Then httpResponse.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the PDF for the selected entry, using the same bracket-name rule as FindOnePDF, and
    ''' passes True and bInside through to findPDF. For an unsaved document only a message is shown.
    ''' </summary>
    Public Sub OpenPDF(Optional bInside As Boolean = False)
        Try
            Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument

            Dim spath As String
            Dim sName As String
            spath = doc.Path

            If spath = "" Then
                MsgBox("Please save the file first")
                Exit Sub
            End If

            If IsNothing(clbDatabase.SelectedItem) = False Then
                sName = RegularExpressions.Regex.Match(clbDatabase.SelectedItem, "\[(.*?)\]").Groups(1).Value
                sName = System.Text.RegularExpressions.Regex.Replace(sName, " *", "")
                findPDF(sName, spath, True, "", bInside)

            End If
        Catch ex As Exception
            MyLog("Error...OpenPDF")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the PubMed record address from the selected entry's PMID. The PMID must start with 5
    ''' to 11 digits, unlike the 4 to 9 that FindOnePDF accepts. With bInside it goes to ShowPDF;
    ''' otherwise Process.Start hands it to the system's default handler. With no selection,
    ''' SelectedIndex is -1, so the sDB lookup throws and only the log line is written.
    ''' </summary>
    Public Sub OpenWeb(bInside As Boolean)
        Try
            Dim nIndex As Integer
            nIndex = clbDatabase.SelectedIndex
            Dim sPMID As String
            Dim sUrl As String
            sPMID = System.Text.RegularExpressions.Regex.Match(sDB(nIndex), "<PMID>(.*?)</PMID>").Groups(1).Value
            If RegularExpressions.Regex.IsMatch(sPMID, "^(\d{5,11})") Then
                sUrl = "http://www.ncbi.nlm.nih.gov/pubmed/" & sPMID
                If bInside = True Then
                    Globals.ThisAddIn.ShowPDF(sUrl, "")
                Else
                    System.Diagnostics.Process.Start(sUrl)
                End If
            End If
        Catch ex As Exception
            MyLog("Error...OpenWeb")
        End Try


    End Sub

    ''' <summary>
    ''' Same as OpenWeb, but the PMID is appended to the text of tbPubmedWebString. For example, a
    ''' prefix "X" and PMID "12345" give "X12345". Errors are logged under the OpenWeb label.
    ''' </summary>
    Public Sub OpenCustomWeb(bInside As Boolean)
        Try
            Dim nIndex As Integer
            nIndex = clbDatabase.SelectedIndex
            Dim sPMID As String
            Dim sUrl As String
            sPMID = System.Text.RegularExpressions.Regex.Match(sDB(nIndex), "<PMID>(.*?)</PMID>").Groups(1).Value
            If RegularExpressions.Regex.IsMatch(sPMID, "^(\d{5,11})") Then
                sUrl = tbPubmedWebString.Text & sPMID
                If bInside = True Then
                    Globals.ThisAddIn.ShowPDF(sUrl, "")
                Else
                    System.Diagnostics.Process.Start(sUrl)
                End If
            End If
        Catch ex As Exception
            MyLog("Error...OpenWeb")
        End Try
    End Sub

    Private Sub CopyPDFPath_Click(sender As Object, e As EventArgs) Handles CopyPDFPath.Click
        CopyPath()
    End Sub

    ''' <summary>
    ''' Copies to the clipboard the reference folder path plus year and first author, with no
    ''' extension. For example, YR 2001 and AU1 Smith give "...\Refs\2001Smith". This name differs
    ''' from the bracket name used when files are saved. The folder is found like in
    ''' GetPDFandFolderPath but never created, so without one only the bare name is copied.
    ''' </summary>
    Public Sub CopyPath()
        Try

            Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
            Dim sPath As String
            Dim sFullPath As String
            Dim sMyRef As String
            Dim nIndex As Integer
            Dim sName As String
            Dim sAU As String
            Dim sYr As String

            sPath = doc.Path
            sFullPath = ""

            nIndex = clbDatabase.SelectedIndex
            sMyRef = sDB(nIndex)

            sAU = System.Text.RegularExpressions.Regex.Match(sMyRef, "<AU1>(.*)</AU1>").Groups(1).Value
            sYr = System.Text.RegularExpressions.Regex.Match(sMyRef, "<YR>(.*)</YR>").Groups(1).Value
            sName = sYr & sAU

            Dim dir2 As New System.IO.DirectoryInfo(sPath)
            Dim dirs() As System.IO.DirectoryInfo
            dirs = dir2.GetDirectories

            Dim i As Integer
            For i = 0 To dirs.Length - 1
                If System.Text.RegularExpressions.Regex.IsMatch(dirs(i).Name, "^Ref", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    sFullPath = dirs(i).FullName & "\"
                    Exit For
                End If
            Next
            sFullPath = sFullPath & sName
            System.Windows.Forms.Clipboard.SetText(sFullPath)

        Catch ex As Exception
            MyLog("Error...CopyPath")
        End Try


    End Sub

    ''' <summary>
    ''' The passed track-changes value is replaced by the document's own setting, which the Finally
    ''' block restores. The Finally block also runs on the early exit when the document has no
    ''' fields.
    ''' </summary>
    Public Sub UpdateRefInDocumentPMID(ByVal nIndex As Integer, ByVal _bTrackRev As Boolean)

        Dim app As Word.Application = Globals.ThisAddIn.Application
        Dim doc As Word.Document = app.ActiveDocument
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try

            Dim field As Word.Field
            Dim sOldCiteRef As String
            Dim nNewXMLText As String 'new reference in XML form
            Dim bFound As Boolean

            nNewXMLText = sDB(nIndex)
            sOldCiteRef = System.Text.RegularExpressions.Regex.Match(nNewXMLText, "<PMID>(.*)</PMID>").Groups(1).Value

            Dim sRow As String
            Dim newCiteRef As String
            Dim NL As String

            Dim sSeparateReferences() As String
            Dim sSeparateReference As String
            Dim sNewField_inner As String

            newCiteRef = ""
            NL = vbCrLf

            If doc.Fields.Count = 0 Then
                Exit Sub
            End If
            ' Each FS.CITE field holding MedCite entries is rebuilt from its first "<MedCite" to
            ' its last "</MedCite>". Any entry whose PMID equals that of sDB(nIndex) is replaced
            ' by sDB(nIndex). For example, entries with PMIDs 111 and 222 and a new record with
            ' 222 keep 111 and replace the second. The field code is written only when something
            ' matched, and text outside that span is not carried over.
            For Each field In doc.Fields
                If IsNothing(field.Code.Text) = False Then
                    bFound = False
                    sNewField_inner = " ADDIN FS.CITE <FSCite>" ' for the whole reference field
                    newCiteRef = field.Code.Text

                    If System.Text.RegularExpressions.Regex.IsMatch(newCiteRef, "FS.CITE") AndAlso System.Text.RegularExpressions.Regex.IsMatch(newCiteRef, "<MedCite") Then
                        newCiteRef = System.Text.RegularExpressions.Regex.Match(newCiteRef, "(<MedCite.*</MedCite>)").Groups(1).Value
                        ' The text starts with "<MedCite", so Split yields an empty first piece;
                        ' it is skipped, and the other pieces get the prefix back.
                        sSeparateReferences = System.Text.RegularExpressions.Regex.Split(newCiteRef, "<MedCite")

                        For Each sSeparateReference In sSeparateReferences  ' for each ref in the reference field
                            sRow = sSeparateReference

                            If sRow <> "" Then
                                sRow = "<MedCite" & sRow

                                Dim sCiteRef As String
                                sCiteRef = System.Text.RegularExpressions.Regex.Match(sRow, "<PMID>(.*)</PMID>").Groups(1).Value
                                ' An entry with no PMID also matches when the sDB record has no
                                ' PMID, since both sides are "".
                                If sOldCiteRef = sCiteRef Then
                                    sRow = sDB(nIndex)
                                    bFound = True
                                End If
                                sNewField_inner = sNewField_inner & sRow
                            End If
                        Next
                        sNewField_inner = sNewField_inner & "</FSCite>"
                        If bFound = True Then
                            field.Code.Text = sNewField_inner
                        End If


                    End If
                End If

            Next

        Catch ex As Exception
            MyLog("Error...UpdateRefInDocumentPMID")
        Finally
            doc.TrackRevisions = _bTrackRev
        End Try


    End Sub

    ''' <summary>
    ''' Walks and rebuilds the fields like UpdateRefInDocumentPMID. Here an entry is replaced when
    ''' it contains the reference's earlier text sDBOriginalText, instead of when its PMID matches.
    ''' Errors are logged under the PMID method's label.
    ''' </summary>
    Public Sub UpdateRefInDocumentsDB(ByVal nIndex As Integer, ByRef sDBOriginalText As String, ByVal _bTrackRev As Boolean)
        Dim app As Word.Application = Globals.ThisAddIn.Application
        Dim doc As Word.Document = app.ActiveDocument
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try

            Dim field As Word.Field
            Dim sOldCiteRef As String
            Dim nNewXMLText As String 'new reference in XML form
            Dim bFound As Boolean

            nNewXMLText = sDB(nIndex)
            sOldCiteRef = System.Text.RegularExpressions.Regex.Match(nNewXMLText, "<PMID>(.*)</PMID>").Groups(1).Value

            Dim sRow As String
            Dim newCiteRef As String
            Dim NL As String

            Dim sSeparateReferences() As String
            Dim sSeparateReference As String
            Dim sNewField_inner As String

            newCiteRef = ""
            NL = vbCrLf

            If doc.Fields.Count = 0 Then
                Exit Sub
            End If
            For Each field In doc.Fields
                If IsNothing(field.Code.Text) = False Then
                    bFound = False
                    sNewField_inner = " ADDIN FS.CITE <FSCite>" ' this is for the whole reference field
                    newCiteRef = field.Code.Text

                    If System.Text.RegularExpressions.Regex.IsMatch(newCiteRef, "FS.CITE") AndAlso System.Text.RegularExpressions.Regex.IsMatch(newCiteRef, "<MedCite") Then
                        newCiteRef = System.Text.RegularExpressions.Regex.Match(newCiteRef, "(<MedCite.*</MedCite>)").Groups(1).Value
                        sSeparateReferences = System.Text.RegularExpressions.Regex.Split(newCiteRef, "<MedCite")

                        For Each sSeparateReference In sSeparateReferences  ' for each ref in the reference field
                            sRow = sSeparateReference

                            If sRow <> "" Then
                                sRow = "<MedCite" & sRow

                                If InStr(sRow, sDBOriginalText) Then
                                    sRow = sDB(nIndex)
                                    bFound = True
                                End If
                                sNewField_inner = sNewField_inner & sRow
                            End If
                        Next
                        sNewField_inner = sNewField_inner & "</FSCite>"
                        If bFound = True Then
                            field.Code.Text = sNewField_inner
                        End If


                    End If
                End If


            Next

        Catch ex As Exception
            MyLog("Error...UpdateRefInDocumentPMID")
        Finally
            doc.TrackRevisions = _bTrackRev
        End Try


    End Sub

    ''' <summary>
    ''' Hands the selected entry's PMID to the add-in's SearchPubmed property when it starts with 5
    ''' to 11 digits; otherwise nothing happens.
    ''' </summary>
    Public Sub OpenPMIDInPubmed()
        Try
            Dim nIndex As Integer
            nIndex = clbDatabase.SelectedIndex
            Dim sPMID As String

            sPMID = System.Text.RegularExpressions.Regex.Match(sDB(nIndex), "<PMID>(.*?)</PMID>").Groups(1).Value

            If RegularExpressions.Regex.IsMatch(sPMID, "^(\d{5,11})") Then
                Globals.ThisAddIn.SearchPubmed = sPMID
            End If
        Catch ex As Exception
            MyLog("Error...OpenPMIDInPubmed")
        End Try

    End Sub

#End Region



    Private Sub InsertInDocumentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertInDocumentToolStripMenuItem.Click
        InsertInDoc()
    End Sub
End Class
