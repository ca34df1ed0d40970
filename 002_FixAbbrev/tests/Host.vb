' Test helper, compiled into both parts' tests: one UI thread for the add-in, as Word has, the host's
' calls made on it once per process, and the expiry message answered as a user would.
Imports System.Threading
Imports Word = Microsoft.Office.Interop.Word
Imports Microsoft.VisualStudio.Tools.Office

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Host
    Private ReadOnly oInvoker As Form = StartUiThread()
    Private oAddIn As ThisAddIn
    Friend ReadOnly App As New Word.Application
    Friend sExpiryAnswered As String

    ''' <summary>The thread's code touches no field of this module, whose initializer waits for it.</summary>
    Private Function StartUiThread() As Form
        Dim ready As New ManualResetEvent(False)
        Dim f As Form = Nothing
        Dim t As New Thread(Sub()
                                f = New Form
                                Dim h As IntPtr = f.Handle
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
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
                                              If f Is oInvoker OrElse Not f.Modal Then Continue For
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
                App.ActiveDocument = New Word.Document("")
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
End Module
