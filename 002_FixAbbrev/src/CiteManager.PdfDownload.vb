' Finds, downloads and opens the PDFs and web pages of references listed in the pane's database
' list, and rewrites citation fields in the active Word document. GetPDFandFolderPath resolves the
' saved document's folder and its reference subfolder, which FindOnePDF then uses. FindOnePDF
' first asks findPDF for a local copy; otherwise it follows PubMed pages link by link with
' GetTextFromURL until it finds a PDF address, and DownloadFile saves that file. Results go back
' to the caller as a status byte and as list-row properties set through Invoke, so the list is
' changed on the control's thread. The Open and Copy members act on the row selected in
' clbDatabase, and the two Update members replace matching entries inside citation field codes
' while track changes is off.
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.Net
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

#Region "Variables"

#End Region
#Region "Window"
    ''' <summary>
    ''' Passes a property value for one row straight to clbDatabase, so other code can set row flags
    ''' without touching the list control.
    ''' </summary>
    Public Sub CLBSetProperty(ByVal nIndex As Integer, ByVal nProp As Integer, ByVal bVal As Byte)
        clbDatabase.SetProperty(nIndex, nProp, bVal)
    End Sub

#End Region

    ''' <summary>
    ''' Fills both ByRef outputs: sPath gets the active document's folder, and sFullPath gets the
    ''' first subfolder whose name starts with "ref" in any case, or a new "References" subfolder
    ''' when none exists. For an unsaved document sPath is empty, a message is shown and sFullPath
    ''' is left as the caller passed it.
    ''' </summary>
    Public Sub GetPDFandFolderPath(ByRef sPath As String, ByRef sFullPath As String)
        Try
            ooMyLog = AddressOf MyLog
            Dim doc As Word.Document
            doc = Globals.ThisAddIn.Application.ActiveDocument
            sPath = doc.Path
            If sPath = "" Then
                MsgBox("Please save the file first")
                Exit Sub
            End If

            Dim nd As New IO.DirectoryInfo(sPath)
            Dim DIRs As IO.DirectoryInfo() = nd.GetDirectories()

            Dim bRefFound As Boolean = False

            Dim dir As IO.DirectoryInfo
            For Each dir In DIRs
                ' Subfolders are checked in the order GetDirectories returns them and the first
                ' match wins, so both "Refs" and "references" qualify.
                If System.Text.RegularExpressions.Regex.IsMatch(dir.Name, "^ref", RegexOptions.IgnoreCase) Then
                    sFullPath = dir.FullName

                    bRefFound = True
                    Exit For
                End If
            Next
            If bRefFound = False Then
                sFullPath = sPath + "\References"
                Dim n As New IO.DirectoryInfo(sFullPath)
                ' If creating the folder fails, the method returns quietly with sFullPath already
                ' set to the path that could not be created.
                Try
                    n.Create()
                Catch
                    Exit Sub
                End Try

            End If
        Catch ex As Exception
            Invoke(ooMyLog, New Object() {"Error...GetPDFandFolderPath"})
        End Try

    End Sub

    ''' <summary>
    ''' Tries to get a PDF for one list row. It returns 0 when nothing was obtained, 1 when a file
    ''' was downloaded into sFullPath, and 2 when findPDF reports an existing copy under sPath. The
    ''' row is highlighted with 1 while the work runs.
    ''' </summary>
    Public Function FindOnePDF(ByVal nIndex As Integer, _
                                ByRef sPath As String, ByRef sFullPath As String, _
                                ByRef CLB As CustomCheckedListBox, ByRef DB As ArrayList) As Byte


        Dim bSuccess As Byte = 0
        Try
            ooCLBDatabaseSetProperty = AddressOf CLBDatabaseSetProperty
            ooMyLog = AddressOf MyLog

            ' Only rows whose pNotHeading value is 1 or 3 are handled; any other row returns 0
            ' with no property changes.
            If CLB.GetProperty(nIndex, pNotHeading) = 1 OrElse CLB.GetProperty(nIndex, pNotHeading) = 3 Then
                ' The database entry must carry a PMID of 4 to 9 digits, because the PubMed
                ' address is built from it; without one the status label says so and the method
                ' returns 0.
                If Regex.IsMatch(DB.Item(nIndex), "<PMID>\d{4,9}</PMID>") Then
                    ' Invoke runs the property change on the control's thread, because this method
                    ' is also reached from the PDF thread.
                    Invoke(ooCLBDatabaseSetProperty, New Object() {nIndex, pHighlight, CInt(1), CLB})

                    Dim sCLBText As String = CLB.GetText(nIndex)

                    ' The reference key is the text inside the first pair of square brackets with
                    ' all spaces removed, so a row "[Lee 2003] Title" gives "Lee2003". Both
                    ' findPDF and the saved file name use this key.
                    Dim sRefNumberOnlyForPDF As String = Regex.Match(sCLBText, "\[(.*?)\]").Groups(1).Value()

                    sRefNumberOnlyForPDF = Regex.Replace(sRefNumberOnlyForPDF, " *", "")

                    ' sCLBText is reused below as the buffer for each fetched page, and
                    ' GetTextFromURL overwrites it.
                    sCLBText = Regex.Replace(sCLBText, "(\d+|<.*>)-(<|\[)", "$2")

                    If findPDF(sRefNumberOnlyForPDF, sPath, False, "", False) Then
                        bSuccess = 2
                    Else
                        Dim sPMID As String = Regex.Match(DB.Item(nIndex), "<PMID>(\d{4,9})</PMID>").Groups(1).Value
                        Dim sPubmedHTML As String = "http://www.ncbi.nlm.nih.gov/pubmed/" + sPMID
                        Dim sRegexForHTML As String = "href=""(.{1,40}PrId.*?)"""
                        ' GetTextFromURL replaces sPubmedHTML with the first capture of the regex
                        ' on the fetched page, here a relative link of up to 40 characters that
                        ' contains "PrId". It becomes an empty string when the fetch fails or
                        ' nothing matches.
                        GetTextFromURL(sPubmedHTML, sCLBText, sRegexForHTML)
                        If sPubmedHTML <> "" Then
                            ' The link comes from HTML, so its escaped ampersands are restored and
                            ' the PubMed host is put in front before it is fetched.
                            sPubmedHTML = Regex.Replace(sPubmedHTML, "&amp;", "&")
                            sPubmedHTML = "http://www.ncbi.nlm.nih.gov" + sPubmedHTML
                            ' With an empty regex the URL is left as it is and only the page text
                            ' is refreshed, so the branches below search the linked page.
                            GetTextFromURL(sPubmedHTML, sCLBText, "")
                            ' Three page shapes are tried in order. First, a content attribute
                            ' ending in .pdf. Second, a page linking to another publisher host,
                            ' whose own page is fetched for a PDF link. Third, a PDFSTART link
                            ' whose page is fetched for a frame source ending in pdf. Anything
                            ' else leaves no URL.
                            If Regex.IsMatch(sCLBText, "content=""(.{1,100}\.pdf)""", RegexOptions.Singleline Or RegexOptions.IgnoreCase) Then
                                sRegexForHTML = "content=""(.{1,100}\.pdf)"""
                                sPubmedHTML = Regex.Match(sCLBText, sRegexForHTML, RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value
                            ElseIf Regex.IsMatch(sCLBText, "(http://www.sciencedirect.com)") Then
                                sRegexForHTML = "value=""(http://www.sciencedirect.com.*?)"""
                                sPubmedHTML = Regex.Match(sCLBText, sRegexForHTML, RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value
                                If sPubmedHTML <> "" Then
                                    sRegexForHTML = "<a href=""(http://www.sciencedirect.com/science\?_ob=MImg.*?pdf)"""
                                    ' After this call sPubmedHTML holds the matched PDF link or an
                                    ' empty string, and the check below treats the empty string as
                                    ' failure.
                                    GetTextFromURL(sPubmedHTML, sCLBText, sRegexForHTML)
                                Else
                                    sPubmedHTML = ""
                                End If
                            ElseIf Regex.IsMatch(sCLBText, "PDFSTART") Then
                                sRegexForHTML = "href=""(.{1,40}PDFSTART)"""
                                sPubmedHTML = Regex.Match(sCLBText, sRegexForHTML, RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value
                                ' The PDFSTART link is relative, so that publisher's host is put
                                ' in front of it before the next fetch.
                                sPubmedHTML = "http://www3.interscience.wiley.com" + sPubmedHTML
                                sRegexForHTML = "src=""(http.*?pdf)"""
                                GetTextFromURL(sPubmedHTML, sCLBText, sRegexForHTML)
                            Else
                                sPubmedHTML = ""
                            End If
                            If sPubmedHTML <> "" Then
                                Try

                                    ' The file name is built from the row text as shown, not from
                                    ' sCLBText, so it matches the key findPDF searched for; "[Lee
                                    ' 2003]" is saved as sFullPath\Lee2003.pdf.
                                    Dim sSaveFileName As String = Regex.Match(CLB.GetText(nIndex), "\[(.*?)\]").Groups(1).Value
                                    sSaveFileName = Regex.Replace(sSaveFileName, " *", "") + ".pdf"
                                    sSaveFileName = sFullPath + "\" + sSaveFileName
                                    ' DownloadFile catches its own exceptions, so failures there
                                    ' do not reach this Catch; only a written file is a success.
                                    DownloadFile(sPubmedHTML, sSaveFileName)
                                    If File.Exists(sSaveFileName) Then bSuccess = 1
                                Catch ex As Exception
                                    Invoke(ooMyLog, New Object() {"Error...FindOnePDF..PDF download"})
                                Finally
                                End Try
                            End If
                        End If


                    End If

                    ' Each status replaces the highlight 1 set at the start: status 1 gives
                    ' highlight 2 and sets pPDF, status 2 gives highlight 3, and status 0 gives
                    ' highlight 4.
                    If bSuccess = 1 Then

                        Invoke(ooCLBDatabaseSetProperty, New Object() {nIndex, pHighlight, CInt(2), CLB})
                        Invoke(ooCLBDatabaseSetProperty, New Object() {nIndex, pPDF, CInt(1), CLB})
                    ElseIf bSuccess = 2 Then

                        Invoke(ooCLBDatabaseSetProperty, New Object() {nIndex, pHighlight, CInt(3), CLB})
                    Else

                        Invoke(ooCLBDatabaseSetProperty, New Object() {nIndex, pHighlight, CInt(4), CLB})
                    End If
                Else
                    Msg.Text = "No PMID"
                End If
            End If
        Catch ex As Exception
            Invoke(ooMyLog, New Object() {"Error...FindOnePDF"})
        End Try
        Return bSuccess

    End Function

    ''' <summary>
    ''' Fetches sURL and returns the body in sText. When sRegex is given, sURL is replaced with its
    ''' first capture group, or with an empty string when nothing matches. On any error both ByRef
    ''' arguments are cleared, which callers treat as not found.
    ''' </summary>
    Public Sub GetTextFromURL(ByRef sURL As String, ByRef sText As String, Optional ByVal sRegex As String = "")
        ' Used to get the response from the HttpWebRequest.
        Dim response As HttpWebResponse
        Try
            ooMyLog = AddressOf MyLog

            ' Used to make the HttpWebRequest.
            Dim request As HttpWebRequest

            Dim streamResponse As StreamReader

            ' Create the HttpWebRequest object.
            request = CType(WebRequest.Create(sURL), HttpWebRequest)
            ' The setting is read as seconds and converted to milliseconds, so "15" gives a 15000
            ' ms timeout.
            request.Timeout = Int(Val(My.Settings.PDFDownloadTimeOut) * 1000)

            ' Get the HttpWebResponse.
            response = CType(request.GetResponse(), HttpWebResponse)
            ' Every fetch passes through LoopTillPubmedGreen, starts TimerPubmed3perS, stamps
            ' timeLastPubmedCall and then clears bPubmedGreen. These fields are shared by all
            ' callers, so each request in a chain goes through the same pacing.
            LoopTillPubmedGreen()
            Invoke(New MethodInvoker(AddressOf TimerPubmed3perS.Start)) ' on the pane's thread, from the PDF thread
            timeLastPubmedCall = Now()


            streamResponse = New StreamReader(response.GetResponseStream)

            bPubmedGreen = False
            Dim cc As New CookieContainer
            request.CookieContainer = cc
            For Each reqCookie As Cookie In response.Cookies
                cc.Add(reqCookie)
            Next

            sText = streamResponse.ReadToEnd
            ' A newline followed by six spaces is folded into one space, so attributes wrapped
            ' across lines still match the patterns callers pass in.
            sText = Regex.Replace(sText, "\n      ", " ")
            ' Singleline and IgnoreCase let a pattern span line breaks and ignore the case of tags
            ' and attributes.
            If sRegex <> "" Then sURL = Regex.Match(sText, sRegex, RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value

        Catch ex As Exception
            sText = ""
            sURL = ""
            Invoke(ooMyLog, New Object() {"Error...GetTextFromURL"})
        Finally
            ' The response is closed on every path, including after an error.
            If response IsNot Nothing Then response.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the body of sURL to sFileName, but only when the server reports the content type
    ''' exactly as "application/pdf". Any other type, including one with added parameters, writes
    ''' nothing. Errors are logged and not rethrown, so callers check for the file.
    ''' </summary>
    Public Sub DownloadFile(ByVal sURL As String, ByVal sFileName As String)
        ' Used to get the response from the HttpWebRequest.
        Dim response As HttpWebResponse
        Dim outstream As Stream
        Try

            ooMyLog = AddressOf MyLog
            ' Used to make the HttpWebRequest.
            Dim request As HttpWebRequest

            ' Create the HttpWebRequest object.
            request = CType(WebRequest.Create(sURL), HttpWebRequest)
            Dim cc As New CookieContainer
            request.CookieContainer = cc
            request.Timeout = Int(Val(My.Settings.PDFDownloadTimeOut) * 1000)

            ' Get the HttpWebResponse.
            response = CType(request.GetResponse(), HttpWebResponse)

            If response.ContentType = "application/pdf" Then
                Dim instream As Stream

                instream = response.GetResponseStream()
                ' FileMode.Create overwrites any existing file of the same name.
                outstream = New FileStream(sFileName, FileMode.Create)

                ' The body is copied in 256-byte chunks until Read returns 0 at the end of the
                ' stream.
                Dim buffer As Byte() = New Byte(255) {}
                Dim size As Integer = instream.Read(buffer, 0, buffer.Length)

                For Each reqCookie As Cookie In response.Cookies
                    cc.Add(reqCookie)
                Next

                While size > 0
                    outstream.Write(buffer, 0, size)
                    size = instream.Read(buffer, 0, buffer.Length)
                End While

                outstream.Close()

            End If

        Catch ex As Exception
            Invoke(ooMyLog, New Object() {"Error...DownloadFile"})
        Finally
            ' Both are closed here as well, so a failed copy does not leave the file or the
            ' connection open.
            If outstream IsNot Nothing Then outstream.Close()
            If response IsNot Nothing Then response.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Opens the PDF for the selected row by passing its bracket key, with spaces removed, to
    ''' findPDF with the open flag set; bInside is passed on unchanged. The document must be saved,
    ''' because its folder is where findPDF searches.
    ''' </summary>
    Public Sub OpenPDF(Optional ByVal bInside As Boolean = False)
        Try

            Dim doc As Word.Document

            doc = Globals.ThisAddIn.Application.ActiveDocument

            Dim sPath As String = doc.Path
            If sPath = "" Then
                MsgBox("Please save the file first")
                Exit Sub
            End If

            If Not IsNothing(clbDatabase.SelectedItem) Then

                Dim sRefNumberOnlyForPDF As String = Regex.Match(clbDatabase.SelectedItem, "\[(.*?)\]").Groups(1).Value()
                sRefNumberOnlyForPDF = Regex.Replace(sRefNumberOnlyForPDF, " *", "")

                findPDF(sRefNumberOnlyForPDF, sPath, True, "", bInside)

            End If

        Catch ex As Exception
            MyLog("Error...OpenPDF")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the PubMed page for the selected row's PMID: inside the add-in through ShowPDF when
    ''' bInside is true, otherwise in the default browser through Process.Start. With no selection
    ''' the index is -1, the lookup throws and the error is only logged.
    ''' </summary>
    Public Sub OpenWeb(ByVal bInside As Boolean)

        Try
            Dim nSelectedIndex As Integer = clbDatabase.SelectedIndex
            Dim sPMID As String = Regex.Match(sDB(nSelectedIndex), "<PMID>(.*?)</PMID>").Groups(1).Value()
            ' Only a value starting with 5 to 11 digits is used, a different range from the 4 to 9
            ' digits FindOnePDF accepts.
            If Regex.IsMatch(sPMID, "^(\d{5,11})") Then ' Webs can have numbers
                Dim sWeb As String = "http://www.ncbi.nlm.nih.gov/pubmed/" & sPMID
                If bInside Then
                    Globals.ThisAddIn.ShowPDF(sWeb, "")
                Else
                    Process.Start(sWeb)
                End If



            End If

        Catch ex As Exception
            MyLog("Error...OpenWeb")
        End Try
    End Sub
    ''' <summary>
    ''' Same as OpenWeb, except the address is the text in tbPubmedWebString followed by the PMID,
    ''' so the user sets the prefix.
    ''' </summary>
    Public Sub OpenCustomWeb(ByVal bInside As Boolean)

        Try
            Dim nSelectedIndex As Integer = clbDatabase.SelectedIndex
            Dim sPMID As String = Regex.Match(sDB(nSelectedIndex), "<PMID>(.*?)</PMID>").Groups(1).Value()
            If Regex.IsMatch(sPMID, "^(\d{5,11})") Then ' Webs can have numbers
                Dim sWeb As String = tbPubmedWebString.Text & sPMID
                If bInside Then
                    Globals.ThisAddIn.ShowPDF(sWeb, "")
                Else
                    Process.Start(sWeb)
                End If


            End If

        Catch ex As Exception
            MyLog("Error...OpenWeb")
        End Try
    End Sub

    ''' <summary>
    ''' Copies to the clipboard a path built from the selected entry's year and first author; for
    ''' example, YR 2004 and AU1 Smith give "2004Smith" under the first subfolder whose name starts
    ''' with "Ref". With no such folder only the name is copied, and an empty result makes
    ''' Clipboard.SetText throw, which is logged.
    ''' </summary>
    Public Sub CopyPath()
        Try
            Dim doc As Word.Document

            doc = Globals.ThisAddIn.Application.ActiveDocument
            Dim sPath = doc.Path
            Dim sSubDirPath As String = ""
            Dim nSelectedIndex As Integer = clbDatabase.SelectedIndex
            Dim sCurrentDB As String = CStr(sDB(nSelectedIndex))
            Dim sAU1 As String = Regex.Match(sCurrentDB, "<AU1>(.*)</AU1>").Groups(1).Value()
            Dim sYR As String = Regex.Match(sCurrentDB, "<YR>(.*)</YR>").Groups(1).Value()
            Dim sPDFName As String = sYR + sAU1

            Dim nd As New IO.DirectoryInfo(sPath)
            Dim DIRs As IO.DirectoryInfo() = nd.GetDirectories()

            Dim dir As IO.DirectoryInfo
            For Each dir In DIRs

                If Regex.IsMatch(dir.Name, "^Ref", RegexOptions.IgnoreCase) Then
                    sSubDirPath = dir.FullName + "\"
                    Exit For
                End If
            Next
            sSubDirPath += sPDFName
            System.Windows.Forms.Clipboard.SetText(sSubDirPath)
        Catch ex As Exception
            MyLog("Error...CopyPath")
        End Try
    End Sub

    ''' <summary>
    ''' In every citation field of the active document, replaces each stored entry whose PMID equals
    ''' that of sDB(nIndex) with the current text of sDB(nIndex). Track changes is switched off
    ''' first so the rewrite is not recorded. The saved setting is restored in Finally, which also
    ''' runs on the early exit when the document has no fields.
    ''' </summary>
    Public Sub UpdateRefInDocumentPMID(ByVal nIndex As Integer, ByVal _bTrackRev As Boolean)
        Dim appWord As Word.Application = Globals.ThisAddIn.Application
        Dim doc As Word.Document = appWord.ActiveDocument
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try

            Dim bFound As Boolean
            Dim sField As Word.Field
            Dim sCode, sPMID, sCite, sFSCite As String
            Dim a() As String
            sCite = CStr(sDB(nIndex))
            ' If the entry has no PMID this value is empty, and it then matches stored entries
            ' that also lack one.
            sPMID = Regex.Match(sCite, "<PMID>(.*)</PMID>").Groups(1).Value()
            sCode = ""

            If doc.Fields.Count = 0 Then Exit Sub
            For Each sField In doc.Fields
                If Not IsNothing(sField.Code.Text) Then
                    bFound = False
                    sFSCite = " ADDIN " + "FS.CITE <FSCite>"
                    sCode = sField.Code.Text


                    ' The dot in "FS.CITE" matches any character; fields without a "<MedCite" part
                    ' are left untouched.
                    If Regex.IsMatch(sCode, "FS.CITE") Then

                        If Regex.IsMatch(sCode, "<MedCite") Then 'earlier version
                            ' The greedy match keeps everything from the first "<MedCite" to the
                            ' last "</MedCite>", and text outside that span is not carried into
                            ' the rebuilt code.
                            sCode = Regex.Match(sCode, "(<MedCite.*</MedCite>)").Groups(1).Value ' if medcite is absent just skip
                            ' Splitting drops the "<MedCite" separators and leaves an empty first
                            ' piece, which is skipped; each kept piece gets the prefix back. For
                            ' "<MedCite>A</MedCite><MedCite>B</MedCite>" this yields the two
                            ' entries.
                            a = Regex.Split(sCode, "<MedCite")
                            For Each sCite In a
                                If sCite <> "" Then
                                    sCite = "<MedCite" & sCite
                                    Dim sPMIDinDoc As String = Regex.Match(sCite, "<PMID>(.*)</PMID>").Groups(1).Value()
                                    If sPMID = sPMIDinDoc Then
                                        sCite = CStr(sDB(nIndex))
                                        bFound = True
                                    End If
                                    sFSCite = sFSCite + sCite
                                End If
                            Next
                            sFSCite += "</FSCite>"

                            ' The field is rewritten only when at least one entry matched, so
                            ' other citation fields keep their exact code.
                            If bFound = True Then
                                sField.Code.Text = sFSCite
                            End If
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
    ''' Works like UpdateRefInDocumentPMID, but picks stored entries that contain sDBOriginalText
    ''' anywhere, so an entry can be matched after its PMID has changed. InStr returns a nonzero
    ''' position for an empty sDBOriginalText, so in that case every entry in each citation field is
    ''' replaced.
    ''' </summary>
    Public Sub UpdateRefInDocumentsDB(ByVal nIndex As Integer, ByRef sDBOriginalText As String, ByVal _bTrackRev As Boolean)

        Dim appWord As Word.Application = Globals.ThisAddIn.Application
        Dim doc As Word.Document = appWord.ActiveDocument
        _bTrackRev = doc.TrackRevisions
        doc.TrackRevisions = False
        Try

            Dim bFound As Boolean
            Dim sField As Word.Field
            Dim sCode, sPMID, sCite, sFSCite As String
            Dim a() As String
            sCite = CStr(sDB(nIndex))
            sPMID = Regex.Match(sCite, "<PMID>(.*)</PMID>").Groups(1).Value()
            sCode = ""

            If doc.Fields.Count = 0 Then Exit Sub
            For Each sField In doc.Fields
                If Not IsNothing(sField.Code.Text) Then
                    bFound = False
                    sFSCite = " ADDIN " + "FS.CITE <FSCite>"
                    sCode = sField.Code.Text


                    If Regex.IsMatch(sCode, "FS.CITE") Then

                        If Regex.IsMatch(sCode, "<MedCite") Then 'earlier version
                            sCode = Regex.Match(sCode, "(<MedCite.*</MedCite>)").Groups(1).Value ' if medcite is absent just skip
                            a = Regex.Split(sCode, "<MedCite")
                            For Each sCite In a
                                If sCite <> "" Then
                                    sCite = "<MedCite" & sCite

                                    If InStr(sCite, sDBOriginalText) <> 0 Then
                                        sCite = CStr(sDB(nIndex))
                                        bFound = True
                                    End If
                                    sFSCite = sFSCite + sCite
                                End If
                            Next
                            sFSCite += "</FSCite>"

                            If bFound = True Then
                                sField.Code.Text = sFSCite
                            End If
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
    ''' Hands the selected PMID to the add-in's SearchPubmed property, after the same 5 to 11 digit
    ''' check that OpenWeb uses.
    ''' </summary>
    Public Sub OpenPMIDInPubmed()
        Try
            Dim nSelectedIndex As Integer = clbDatabase.SelectedIndex
            Dim sPMID As String = Regex.Match(sDB(nSelectedIndex), "<PMID>(.*?)</PMID>").Groups(1).Value()
            If Regex.IsMatch(sPMID, "^(\d{5,11})") Then ' Webs can have numbers
                Globals.ThisAddIn.SearchPubmed = sPMID ' this is an addin function which starts pubmed

            End If

        Catch ex As Exception
            MyLog("Error...OpenPMIDInPubmed")
        End Try
    End Sub

    ''' <summary>
    ''' Menu handlers that only forward to CopyPath and InsertInDoc.
    ''' </summary>
    Private Sub CopyPDFPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyPDFPath.Click
        CopyPath()
    End Sub

    Private Sub InsertInDocumentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertInDocumentToolStripMenuItem.Click
        InsertInDoc()
    End Sub

End Class
