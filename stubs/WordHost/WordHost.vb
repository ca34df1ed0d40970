' The host example, a stand-in for Word: not Word. It opens a document (a text file in which a field is
' written {{code||result}}), loads the add-in DLL named on its command line, makes the host's calls and
' shows one window: the document, the add-in's ribbon controls and its visible task panes.
'   mono WordHost.exe <add-in DLL> <document file>
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.VisualStudio.Tools.Office

Public Module WordHost

    Private ReadOnly app As New Microsoft.Office.Interop.Word.Application
    Private ReadOnly rtbDocument As New RichTextBox With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private ReadOnly flpRibbon As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
    Private bShowing As Boolean

    <STAThread>
    Public Sub Main(ByVal args() As String)
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: WordHost <add-in DLL> <document file>")
            Environment.Exit(2)
        End If
        ' Windows frees a web connection when its response is read to the end; Mono only when it is
        ' closed, which the add-in leaves to the collector: more connections per host stand in for that.
        System.Net.ServicePointManager.DefaultConnectionLimit = 1000
        Dim frm As New Form With {.Text = "Word host - " & Path.GetFileName(args(1)), .Size = New Size(1100, 700)}
        Dim pnlPanes As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True, .WrapContents = False}
        frm.Controls.AddRange(New Control() {rtbDocument, pnlPanes, flpRibbon})
        Microsoft.Office.Tools.CustomTaskPaneCollection.HostPaneArea = pnlPanes

        app.ActiveDocument = Open(Path.GetFullPath(args(1)))
        AddHandler app.ActiveDocument.Changed, Sub() ShowDocument()
        AddHandler rtbDocument.SelectionChanged, Sub() If Not bShowing Then SelectInDocument()
        ShowDocument()

        Microsoft.Office.Tools.AddIn.HostApplication = app
        Dim addIn As IOfficeEntryPoint = Nothing
        For Each t As Type In Assembly.LoadFrom(Path.GetFullPath(args(0))).GetTypes()
            If GetType(IOfficeEntryPoint).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then addIn = CType(Activator.CreateInstance(t), IOfficeEntryPoint)
            ' Mono's settings store blanks a setting never read when another is saved: read them all first.
            If GetType(System.Configuration.ApplicationSettingsBase).IsAssignableFrom(t) Then
                Dim settings As System.Configuration.ApplicationSettingsBase = t.GetProperty("Default").GetValue(Nothing)
                For Each p As System.Configuration.SettingsProperty In settings.Properties
                    Dim v As Object = settings(p.Name)
                Next
            End If
        Next
        addIn.Initialize()
        addIn.InitializeDataBindings()
        addIn.FinishInitialization()
        For Each r As OfficeRibbon In OfficeRibbon.Loaded
            ShowRibbon(r)
        Next
        AddHandler frm.FormClosed, Sub() addIn.OnShutdown()
        System.Windows.Forms.Application.Run(frm)
    End Sub

    ''' <summary>The document file's text, each {{code||result}} made a field there.</summary>
    Private Function Open(ByVal sFile As String) As Document
        Dim doc As Document = Document.FromText(File.ReadAllText(sFile).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr))
        doc.Path = Path.GetDirectoryName(sFile)
        doc.Name = Path.GetFileName(sFile)
        Return doc
    End Function

    Private Sub ShowDocument()
        bShowing = True
        Dim doc As Document = app.ActiveDocument
        rtbDocument.Text = doc.Range().Text.Replace(vbCr, vbLf)
        For Each f As Field In doc.Fields
            rtbDocument.Select(f.Result.Start, f.Result.End - f.Result.Start)
            rtbDocument.SelectionColor = Color.Blue
            If f.Highlight <> WdColorIndex.wdNoHighlight Then rtbDocument.SelectionBackColor = If(f.Highlight = WdColorIndex.wdBrightGreen, Color.Lime, Color.Yellow)
        Next
        rtbDocument.Select(doc.Selection.Start, doc.Selection.End - doc.Selection.Start)
        bShowing = False
    End Sub

    Private Sub SelectInDocument()
        app.ActiveDocument.Selection.Start = rtbDocument.SelectionStart
        app.ActiveDocument.Selection.End = rtbDocument.SelectionStart + rtbDocument.SelectionLength
    End Sub

    ''' <summary>Each ribbon control as a button; a toggle as a button that stays down while Checked.</summary>
    Private Sub ShowRibbon(ByVal ribbon As OfficeRibbon)
        For Each rc As RibbonControl In ribbon.Items
            Dim c As Control
            If TypeOf rc Is RibbonToggleButton Then
                c = New CheckBox With {.Appearance = Appearance.Button, .AutoCheck = False}
            Else
                c = New Button
            End If
            c.Text = rc.Label
            c.AutoSize = True
            Dim ctl As RibbonControl = rc
            Dim show As Action = Sub()
                                     c.Enabled = ctl.Enabled
                                     If TypeOf ctl Is RibbonToggleButton Then CType(c, CheckBox).Checked = CType(ctl, RibbonToggleButton).Checked
                                 End Sub
            AddHandler rc.Changed, Sub() show()
            AddHandler c.Click, Sub() ctl.PerformClick()
            show()
            flpRibbon.Controls.Add(c)
        Next
    End Sub

End Module
