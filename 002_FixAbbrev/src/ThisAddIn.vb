' Runs a Word add-in that creates three custom task panes (Pubmed, Cite Manager, Ref Manager) and
' exposes their controls' data to other code through Globals.ThisAddIn. Initialize gets the Word
' Application, registers this instance with Globals and builds the CustomTaskPanes collection.
' FinishInitialization then leads to ThisAddIn_Startup. Startup creates the activity log and
' compares the clock with two fixed cutoffs. Only before the later cutoff does it build the panes
' and the persisted unique ID. VisibleChanged handlers keep the ribbon toggles in step with the
' panes, and TaskPanesThisWindow rebuilds all three panes for the active window.
Imports Microsoft.Office.Tools.Word
Imports Microsoft.Office.Interop.Word
Imports Microsoft.VisualStudio.Tools.Word
Imports Microsoft.VisualBasic.Devices
Imports System.Windows.Forms
Imports Microsoft.Office.Tools

<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddIn
    Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint

    ''' <summary>
    ''' Created in InitializeControls and disposed in OnShutdown; every pane added in this class
    ''' lives in this collection.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Friend WithEvents Application As Microsoft.Office.Interop.Word.Application

    ''' <summary>
    ''' Applied to the Cite Manager pane's width at both places it is created, so startup and
    ''' TaskPanesThisWindow give the same layout.
    ''' </summary>
    Private Const CitManWidth As Integer = 255
    ''' <summary>
    ''' Built in Startup as the Email resource text followed by the stored GUID in parentheses.
    ''' </summary>
    Public UniqueID As String

    ''' <summary>
    ''' Each pane is a pair: a tpc field holds the user control, and its tp partner holds the
    ''' CustomTaskPane wrapping it. WithEvents lets the VisibleChanged handlers below follow a pane
    ''' even after TaskPanesThisWindow reassigns the field.
    ''' </summary>
    Private tpcPubmed As Pubmed
    WithEvents tpPubmed As Microsoft.Office.Tools.CustomTaskPane
    Private tpcCiteManager As CiteManager
    WithEvents tpCiteManager As CustomTaskPane
    Private tpcRefMan As RefMan
    WithEvents tpRefMan As CustomTaskPane

    ''' <summary>
    ''' Created first in Startup, before the expiry check, so MyLog and MyLogSub work in both
    ''' branches.
    ''' </summary>
    Dim frmActivityLog As ActivityLog

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New("AddIn", "ThisAddIn")
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' The Application must be fetched before anything else can use Word, including
        ' TaskPanesThisWindow's ActiveDocument read.
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Word.Application)(GetType(Microsoft.Office.Interop.Word.Application), "Application")
        ' This is the single allowed assignment of Globals.ThisAddIn; the Ribbons and pane code
        ' reach this instance through it.
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        ' InitializeControls creates CustomTaskPanes, which BeginInitialization, EndInitialization
        ' and Startup all need, so it must run before them.
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which runs ThisAddIn_Startup.
        Me.OnStartup()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Protected Overrides Sub InitializeDataBindings()
        ' Begin and end calls wrap BindToData; they are nested, so the add-in is opened first and
        ' closed last.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub InitializeCachedData()
        ' Cached data is filled only when a data host exists and its cache is initialized;
        ' otherwise the step is skipped without error.
        If Me.DataHost IsNot Nothing Then
            If Me.DataHost.IsCacheInitialized Then
                Me.DataHost.FillCachedData(Me)
            End If
        End If
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub BindToData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' StartCaching, StopCaching, IsCached and NeedsFill each forward the member name to
        ' DataHost with this instance as the owner.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub EndInitialization()
        ' Closes in the reverse order of BeginInitialization.
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub InitializeControls()
        ' The two "CustomTaskPanes" strings name the collection for the host runtime.
        Me.CustomTaskPanes = New Microsoft.Office.Tools.CustomTaskPaneCollection(Me.ItemProvider, Me.HostContext, "CustomTaskPanes", Me, "CustomTaskPanes")
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
    Protected Overrides Sub OnShutdown()
        ' The panes are disposed before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

    ''' <summary>
    ''' These accessors read the pane fields set in Startup. If Startup took the expired branch, the
    ''' tpc fields stay Nothing and any member reading them throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property TaskPanePubmed() As CustomTaskPane
        Get
            TaskPanePubmed = tpPubmed
        End Get
    End Property

    Public ReadOnly Property PubmedSelectedText() As String
        Get
            ' Returns whatever text is highlighted in the Pubmed output box; it is empty when
            ' nothing is selected.
            PubmedSelectedText = tpcPubmed.rtbOutput.SelectedText
        End Get
    End Property

    Public ReadOnly Property PubmedRefCount() As Integer
        Get
            PubmedRefCount = tpcPubmed.nRefs
        End Get
    End Property

    Public ReadOnly Property PubmedRefs(ByVal nIndex As Integer) As String
        Get
            ' Passes the index straight to the Pubmed control's sRefs without a range check.
            PubmedRefs = tpcPubmed.sRefs(nIndex)
        End Get
    End Property

    Public ReadOnly Property CiteManSelectedRefs() As String
        Get
            CiteManSelectedRefs = tpcCiteManager.sSelectedList
        End Get
    End Property

    Public Sub DeselectPubmed()
        ' Setting the length to zero removes the highlight but keeps the caret position, so a
        ' later PubmedSelectedText returns empty text.
        tpcPubmed.rtbOutput.SelectionLength = 0
    End Sub

    Public ReadOnly Property TaskPaneCiteManager() As CustomTaskPane
        Get
            TaskPaneCiteManager = tpCiteManager
        End Get
    End Property

    Public ReadOnly Property TaskPaneRefMan() As CustomTaskPane
        Get
            TaskPaneRefMan = tpRefMan
        End Get
    End Property


    ''' <summary>
    ''' Exposed as a plain Form, so callers see only Form members, not sMyLog.
    ''' </summary>
    Public ReadOnly Property formActivityLog() As Form
        Get
            formActivityLog = frmActivityLog
        End Get
    End Property


    Public Sub ShowPDF(ByRef sPDF As String, Optional ByVal sName As String = "")
        ' The pane is made visible first, so the document or details appear in a shown pane.
        Globals.ThisAddIn.TaskPaneRefMan.Visible = True
        tpcRefMan.ShowPDF(sPDF, sName, False)
    End Sub

    Public Sub ShowRefDet(ByRef sDB As String)
        Globals.ThisAddIn.TaskPaneRefMan.Visible = True
        tpcRefMan.ShowRefDetails(sDB)
    End Sub

    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup

        Dim tsElapsedTime As System.TimeSpan
        Dim Guid1 As System.Guid

        frmActivityLog = New ActivityLog

        ' Subtracting the cutoff from Now gives a negative span before that moment and a positive
        ' one after it. For example, one hour early gives -3600 seconds, so this branch is
        ' skipped.
        tsElapsedTime = Now.Subtract(#1/31/2010 11:59:59 PM#)
        If tsElapsedTime.TotalSeconds > 0 Then
            MsgBox("This version of AccuCite has expired")
            ' Past the cutoff, the ribbon controls that open or rebuild the panes are disabled and
            ' no panes are created.
            Globals.Ribbons.FS_FixAbbrev.tglPubmed.Enabled = False
            Globals.Ribbons.FS_FixAbbrev.tglCiteManager.Enabled = False
            Globals.Ribbons.FS_FixAbbrev.tglRefMan.Enabled = False
            Globals.Ribbons.FS_FixAbbrev.btnTPHere.Enabled = False
            frmActivityLog.sMyLog = "This version of AccuCite has expired"
        Else
            ' The second check uses an earlier cutoff, so between the two moments a warning is
            ' shown and logged, but the panes are still built.
            tsElapsedTime = Now.Subtract(#1/1/2010 11:59:59 PM#)
            If tsElapsedTime.TotalSeconds > 0 Then
                MsgBox("This version of AccuCite will expire on Jan 31st. Please download the updated version.")
                frmActivityLog.sMyLog = "This version of AccuCite will expire on Jan 31st. An updated free version is available for download."
            End If

            ' An empty stored ID marks the first run. A new GUID is saved to settings so every
            ' later startup reuses the same value.
            If My.Settings.UniqueID = "" Then
                Guid1 = Guid.NewGuid()
                UniqueID = Guid1.ToString
                My.Settings.UniqueID = UniqueID
                My.Settings.Save()
                ' The settings keep only the bare GUID; the Email prefix is added to the in-memory
                ' value each time.
                UniqueID = My.Resources.Email & "(" & UniqueID & ")"
            Else
                UniqueID = My.Resources.Email & "(" & My.Settings.UniqueID & ")"
            End If

            tpcPubmed = New Pubmed
            ' Called without a window argument, unlike TaskPanesThisWindow, which ties each pane
            ' to the active document window.
            tpPubmed = CustomTaskPanes.Add(tpcPubmed, "Pubmed")
            tpcPubmed.nudFontSize.Value = 18

            tpcCiteManager = New CiteManager
            tpCiteManager = CustomTaskPanes.Add(tpcCiteManager, "Cite Manager")
            ' The Ref Manager pane gets no width setting, so it keeps the default.
            tpCiteManager.Width = CitManWidth

            tpcRefMan = New RefMan
            tpRefMan = CustomTaskPanes.Add(tpcRefMan, "Ref Manager")
        End If
    End Sub


    Private Sub tpPubmed_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpPubmed.VisibleChanged
        ' Pane visibility drives the toggle state, so closing a pane from its own close button
        ' also unchecks its ribbon toggle.
        Globals.Ribbons.FS_FixAbbrev.tglPubmed.Checked = tpPubmed.Visible
    End Sub

    Private Sub tpCiteManager_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpCiteManager.VisibleChanged
        Globals.Ribbons.FS_FixAbbrev.tglCiteManager.Checked = tpCiteManager.Visible
    End Sub

    Private Sub tpRefMan_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpRefMan.VisibleChanged
        Globals.Ribbons.FS_FixAbbrev.tglRefMan.Checked = tpRefMan.Visible

        ' This checks the user controls' Visible flags, not the panes'. VB's And evaluates both
        ' sides, so both controls must exist.
        If tpcRefMan.Visible And tpcCiteManager.Visible Then
            ' A SelectedIndex of -1 means no database entry is selected. In that case RefMan's
            ' reference is left unchanged; otherwise it gets the matching sDB entry.
            If tpcCiteManager.clbDatabase.SelectedIndex > -1 Then RefManReference = tpcCiteManager.sDB(tpcCiteManager.clbDatabase.SelectedIndex)
        End If

    End Sub


    Private Sub ThisAddIn_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
    End Sub

    ''' <summary>
    ''' A pass-through to the RefMan control's sRef; it holds no value of its own.
    ''' </summary>
    Public Property RefManReference() As String
        Get
            RefManReference = tpcRefMan.sRef
        End Get
        Set(ByVal value As String)
            tpcRefMan.sRef = value
        End Set
    End Property

    Public WriteOnly Property CitManReference() As String
        Set(ByVal value As String)
            tpcCiteManager.sRef = value
        End Set
    End Property
    ''' <summary>
    ''' MyLogSub and the MyLog property both write to the same sMyLog field on the activity log.
    ''' </summary>
    Public Sub MyLogSub(ByRef sText As String)
        frmActivityLog.sMyLog = sText
    End Sub
    Public WriteOnly Property MyLog() As String
        Set(ByVal value As String)
            frmActivityLog.sMyLog = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the search term to the Pubmed control's sST field.
    ''' </summary>
    Public WriteOnly Property SearchPubmed() As String
        Set(ByVal value As String)
            tpcPubmed.sST = value
        End Set
    End Property


    ''' <summary>
    ''' Removes every pane titled Pubmed, Cite Manager or Ref Manager and then recreates all three
    ''' for the active document's window. The new controls start fresh, so the old panes' state is
    ''' not carried over.
    ''' </summary>
    Public Sub TaskPanesThisWindow()
        Dim myCustomTaskPane As Microsoft.Office.Tools.CustomTaskPane
        Dim myDocument1 As Document
        Dim ix As Integer

        myDocument1 = Globals.ThisAddIn.Application.ActiveDocument

        ' The loop counts down because Remove shifts later items. For example, with Count 3 it
        ' visits indexes 2, 1 and 0, and removing index 2 leaves 1 and 0 where they were.
        For ix = Me.CustomTaskPanes.Count - 1 To 0 Step -1
            myCustomTaskPane = Me.CustomTaskPanes(ix)
            ' An exception on one pane is swallowed, so the loop still reaches the remaining
            ' panes.
            Try
                ' Panes are matched by title, so these strings must stay the same as the titles
                ' used in Add.
                If myCustomTaskPane.Title = "Pubmed" Or myCustomTaskPane.Title = "Cite Manager" Or myCustomTaskPane.Title = "Ref Manager" Then
                    Me.CustomTaskPanes.Remove(myCustomTaskPane)
                End If
            Catch myError As Exception
            End Try
        Next

        tpcPubmed = New Pubmed
        ' Reassigning the WithEvents field moves the VisibleChanged handler onto the new pane.
        tpPubmed = CustomTaskPanes.Add(tpcPubmed, "Pubmed", myDocument1.ActiveWindow)
        tpcPubmed.nudFontSize.Value = 18

        tpcCiteManager = New CiteManager
        tpCiteManager = CustomTaskPanes.Add(tpcCiteManager, "Cite Manager", myDocument1.ActiveWindow)
        tpCiteManager.Width = CitManWidth

        tpcRefMan = New RefMan
        tpRefMan = CustomTaskPanes.Add(tpcRefMan, "Ref Manager", myDocument1.ActiveWindow)

    End Sub

End Class
