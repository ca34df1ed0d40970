' Test helper, compiled into both parts' tests: one UI thread for the add-in, as Word has, the host's
' calls made on it once per process, and the expiry message answered as a user would.
Imports System.Threading
Imports System.Collections.Generic
Imports Word = Microsoft.Office.Interop.Word
Imports Microsoft.VisualStudio.Tools.Office

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Host
    Private ReadOnly oInvoker As Form = StartUiThread()
    ''' <summary>What the add-in's event handlers threw on the UI thread; the host goes on, as Word does.</summary>
    Friend ReadOnly UiErrors As New List(Of Exception)
    Private oAddIn As ThisAddIn
    Friend ReadOnly App As New Word.Application
    Friend sExpiryAnswered As String

    ''' <summary>The host's window, whose pane area shows the visible panes. The thread's code touches no
    ''' field of this module, whose initializer waits for it.</summary>
    Private Function StartUiThread() As Form
        ' Each run starts from the settings' defaults: user settings go to a folder of its own.
        ' Windows frees a web connection when its response is read to the end; Mono only when it is closed,
        ' which the add-in leaves to the collector: as in the host example, more connections per host.
        System.Net.ServicePointManager.DefaultConnectionLimit = 1000
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", IO.Path.Combine(IO.Path.GetTempPath(), "fixabbrev-settings-" & Guid.NewGuid.ToString("N")))
        Dim ready As New ManualResetEvent(False)
        Dim f As Form = Nothing
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    f = New Form With {.Text = "host", .Size = New System.Drawing.Size(900, 600)}
                                    Dim pnlPanes As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
                                    f.Controls.Add(pnlPanes)
                                    Microsoft.Office.Tools.CustomTaskPaneCollection.HostPaneArea = pnlPanes
                                    AddHandler Application.ThreadException, Sub(sender, e) UiErrors.Add(e.Exception)
                                    f.Show()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    ready.Set()
                                End Try
                                If failure Is Nothing Then Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
        If failure IsNot Nothing Then Throw New InvalidOperationException("the host window did not start", failure)
        Return f
    End Function

    Friend Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        Return CType(oInvoker.Invoke(f), T)
    End Function

    Friend Sub OnUi(ByVal a As Action)
        oInvoker.Invoke(a)
    End Sub

    ''' <summary>Presses the button named sButton on the next modal window that opens, as a user would;
    ''' returns at once, the press comes when the window shows. The window's title goes to sAnswered.</summary>
    Friend Sub AnswerNextDialog(ByVal sButton As String, Optional ByVal onShown As Action(Of Form) = Nothing)
        OnUi(Sub()
                 Dim tmr As New System.Windows.Forms.Timer With {.Interval = 50}
                 AddHandler tmr.Tick, Sub()
                                          For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                              If f Is oInvoker OrElse Not f.Modal OrElse Not f.IsHandleCreated OrElse Not f.Visible Then Continue For
                                              Dim b As Button = FindButton(f, sButton)
                                              If b Is Nothing Then Continue For
                                              tmr.Stop()
                                              tmr.Dispose()
                                              sExpiryAnswered = f.Text
                                              If onShown IsNot Nothing Then onShown(f)
                                              b.PerformClick()
                                              Return
                                          Next
                                      End Sub
                 tmr.Start()
             End Sub)
    End Sub

    Private Function FindButton(ByVal c As Control, ByVal sText As String) As Button
        For Each child As Control In c.Controls
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = sText Then Return CType(child, Button)
            Dim b As Button = FindButton(child, sText)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>The add-in as the host starts it: a document open, the host's calls made, the expiry
    ''' message answered. Once per process, as Globals.ThisAddIn takes one add-in.</summary>
    Friend Function Started() As ThisAddIn
        SyncLock App
            If oAddIn Is Nothing Then
                If App.ActiveDocument Is Nothing Then App.ActiveDocument = New Word.Document("")
                ' Mono's settings store blanks a setting never read when another is saved: read them all first.
                For Each p As Configuration.SettingsProperty In Settings.Properties
                    Dim v As Object = Settings(p.Name)
                Next
                Microsoft.Office.Tools.AddIn.HostApplication = App
                AnswerNextDialog("OK")
                oAddIn = OnUi(Function()
                                  Dim a As New ThisAddIn
                                  Dim entry As IOfficeEntryPoint = a
                                  entry.Initialize()
                                  entry.InitializeDataBindings()
                                  entry.FinishInitialization()
                                  Return a
                              End Function)
            End If
            Return oAddIn
        End SyncLock
    End Function

    ''' <summary>Behind the expiry check: what the ribbon's button does, building the three panes.</summary>
    Friend Function WithPanes() As ThisAddIn
        Dim a As ThisAddIn = Started()
        OnUi(Sub() a.TaskPanesThisWindow())
        Return a
    End Function
    Friend Const sRefDoe As String = "<MedCite><AU1>Doe</AU1><YR>2009</YR><AUS><AU>Doe, J.</AU></AUS><TI>Title testing.</TI><JN>Journal Name</JN><PG>123-4</PG><PMID>12345667</PMID><VO>22</VO><Notes></Notes><Head>Other</Head></MedCite>"
    Friend Const sRefRoe As String = "<MedCite><AU1>Roe</AU1><YR>2001</YR><AUS><AU>Roe, A.</AU></AUS><TI>Another study.</TI><JN>Other Journal</JN><PG>5-9</PG><PMID>11111111</PMID><VO>3</VO><Notes></Notes><Head>Other</Head></MedCite>"

    Friend ReadOnly Property Settings As Global.FixAbbrev.MySettings
        Get
            Return Global.FixAbbrev.My.MySettingsProperty.Settings
        End Get
    End Property

    ''' <summary>A new document (fields written {{code||result}}) made the active one, saved as sName in a
    ''' new folder when sName is given, and the Cite Manager pane of fresh panes shown.</summary>
    Friend Function CiteManagerOn(ByVal sText As String, Optional ByVal sName As String = "") As CiteManager
        Dim doc As Word.Document = Word.Document.FromText(sText)
        If sName <> "" Then
            doc.Path = IO.Path.Combine(IO.Path.GetTempPath(), "fixabbrev-" & Guid.NewGuid.ToString("N"))
            IO.Directory.CreateDirectory(doc.Path)
            doc.Name = sName
        End If
        App.ActiveDocument = doc
        Dim a As ThisAddIn = WithPanes()
        Return OnUi(Function()
                        a.TaskPaneCiteManager.Visible = True
                        Return CType(a.TaskPaneCiteManager.Control, CiteManager)
                    End Function)
    End Function

    Private oPubmedSite As PubmedSite
    Friend nPubmedPort As Integer

    ''' <summary>The PubMed stand-in on a free loopback port, once per process, with http_proxy pointing
    ''' this process's web requests at it.</summary>
    Friend Function PubmedSite() As PubmedSite
        SyncLock App
            If oPubmedSite Is Nothing Then
                oPubmedSite = New PubmedSite(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "records.txt"))
                nPubmedPort = oPubmedSite.Start(0)
                Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & nPubmedPort)
            End If
            Return oPubmedSite
        End SyncLock
    End Function

    ''' <summary>Fresh panes on a new document, the Pubmed pane shown, the PubMed stand-in running.</summary>
    Friend Function PubmedOn(ByVal sText As String) As Pubmed
        PubmedSite()
        App.ActiveDocument = Word.Document.FromText(sText)
        Dim a As ThisAddIn = WithPanes()
        Return OnUi(Function()
                        a.TaskPanePubmed.Visible = True
                        Return CType(a.TaskPanePubmed.Control, Pubmed)
                    End Function)
    End Function

    ''' <summary>Waits, without holding the UI thread, until the condition (checked on it) holds.</summary>
    Friend Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal nSeconds As Integer = 20)
        Dim tEnd As Date = Now.AddSeconds(nSeconds)
        While Not OnUi(condition)
            If Now > tEnd Then Throw New TimeoutException("condition not met in " & nSeconds & " s")
            Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>Raises a control's event as the control itself does, through its protected On... method
    ''' (overrides included), for input a test cannot make: a key, a mouse press, a drag.</summary>
    Friend Sub Raise(ByVal c As Control, ByVal sOnEvent As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(sOnEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>A click on a control that has no PerformClick, such as a label used as a link.</summary>
    Friend Sub Click(ByVal c As Control)
        Raise(c, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Runs a with the modifiers in keys (Ctrl, Shift) held down, as Mono's X11 keyboard state
    ''' records keys held; Control.ModifierKeys reads that state.</summary>
    Friend Sub HoldKeys(ByVal keys As Keys, ByVal a As Action)
        Dim oKeyboard As Object = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim aState As Byte() = oKeyboard.GetType().GetField("key_state_table", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oKeyboard)
        Dim aHeld As New List(Of Integer)
        If (keys And Keys.Control) <> 0 Then aHeld.Add(Keys.ControlKey)
        If (keys And Keys.Shift) <> 0 Then aHeld.Add(Keys.ShiftKey)
        For Each n As Integer In aHeld
            aState(n) = &H80
        Next
        Try
            a()
        Finally
            For Each n As Integer In aHeld
                aState(n) = 0
            Next
        End Try
    End Sub

    ''' <summary>A key pressed in a control, its modifiers held.</summary>
    Friend Sub Press(ByVal c As Control, ByVal keyData As Keys)
        HoldKeys(keyData, Sub() Raise(c, "OnKeyDown", New KeyEventArgs(keyData)))
    End Sub

    ''' <summary>The row the user right-clicked last, which the list's menu items act on.</summary>
    Friend Sub SetRightClickedRow(ByVal cm As CiteManager, ByVal n As Integer)
        GetType(CiteManager).GetField("nItemRightClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(cm, n)
    End Sub
End Module
