' Word add-in host that builds three task panes (Pubmed, Cite Manager, Ref Manager) and an
' activity log form at startup, then lets the rest of the program reach those controls through
' Globals.ThisAddIn. Most public properties and subs forward straight to fields of the pane
' controls, so they only work after Startup has created them. If startup leaves early, no pane is
' created and those fields stay unset. VisibleChanged handlers keep the ribbon toggle buttons in
' step with each pane. TaskPanesThisWindow swaps all three panes for fresh ones tied to the active
' document window.
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Word = Microsoft.Office.Interop.Word

Public NotInheritable Class ThisAddIn

    ''' <summary>
    ''' Width applied to the Cite Manager pane each time it is created, both at startup and in
    ''' TaskPanesThisWindow.
    ''' </summary>
    Const CitManWidth As Integer = 255
    ''' <summary>
    ''' Set at startup to the Email resource followed by the stored GUID in parentheses.
    ''' </summary>
    Public UniqueID As String

    ''' <summary>
    ''' Setting the length to zero clears the highlighted selection in the Pubmed output box and
    ''' leaves the caret where it is.
    ''' </summary>
    Public Sub DeselectPubmed()
        tpcPubmed.rtbOutput.SelectionLength = 0

    End Sub

    ''' <summary>
    ''' Replaced by TaskPanesThisWindow, so callers should read it through these properties each
    ''' time rather than keep the instance.
    ''' </summary>
    Private tpcPubmed As Pubmed
    Public ReadOnly Property TaskPanePubmed() As CustomTaskPane
        Get
            Return tpPubmed
        End Get
    End Property
    Public ReadOnly Property PubmedSelectedText() As String
        Get
            Return tpcPubmed.rtbOutput.SelectedText
        End Get
    End Property
    Public ReadOnly Property PubmedRefCount() As Integer
        Get
            Return tpcPubmed.nRefs
        End Get
    End Property
    ''' <summary>
    ''' Default property, so Globals.ThisAddIn(i) returns entry i of the Pubmed control's sRefs; the
    ''' index is passed through with no range check.
    ''' </summary>
    Default Public ReadOnly Property PubmedRefs(ByVal nIndex As Integer) As String
        Get
            Return tpcPubmed.sRefs(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that tpPubmed_VisibleChanged receives this pane's events.
    ''' </summary>
    Private WithEvents tpPubmed As Microsoft.Office.Tools.CustomTaskPane

    Private tpcCiteManager As CiteManager
    Public ReadOnly Property CiteManSelectedRefs() As String
        Get
            Return tpcCiteManager.sSelectedList
        End Get
    End Property
    Public ReadOnly Property TaskPaneCiteManager() As CustomTaskPane
        Get
            Return tpCiteManager
        End Get
    End Property
    Private WithEvents tpCiteManager As CustomTaskPane

    Private tpcRefMan As RefMan
    Private WithEvents tpRefMan As CustomTaskPane
    Public ReadOnly Property TaskPaneRefMan() As CustomTaskPane
        Get
            Return tpRefMan
        End Get
    End Property
    Private frmActivityLog As ActivityLog
    Public ReadOnly Property formActivityLog() As Form
        Get
            Return frmActivityLog
        End Get
    End Property
    ''' <summary>
    ''' Shows the Ref Manager pane first, then hands the path and optional display name to the
    ''' control, always with False as the third argument.
    ''' </summary>
    Public Sub ShowPDF(ByRef sPDF As String, Optional ByVal sName As String = "")
        Globals.ThisAddIn.TaskPaneRefMan.Visible = True
        tpcRefMan.ShowPDF(sPDF, sName, False)

    End Sub
 
    Public Sub ShowRefDet(ByRef sDB As String)
        Globals.ThisAddIn.TaskPaneRefMan.Visible = True
        tpcRefMan.ShowRefDetails(sDB)
    End Sub

    ''' <summary>
    ''' The log form is created before the cutoff checks, so their messages can be logged even when
    ''' startup exits early.
    ''' </summary>
    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup

        frmActivityLog = New ActivityLog()
        ' Once the current time passes this cutoff, the ribbon toggles are disabled and the sub
        ' returns, so no task pane is created.
        If Now.Subtract(#12/31/2010 11:59:59 PM#).TotalSeconds > 0 Then
            MsgBox("This version of AccuCite has expired")
            Globals.Ribbons.FS_FixAbbrev.tglPubmed.Enabled = False
            Globals.Ribbons.FS_FixAbbrev.tglCiteManager.Enabled = False
            Globals.Ribbons.FS_FixAbbrev.tglRefMan.Enabled = False
            Globals.Ribbons.FS_FixAbbrev.btnTPHere.Enabled = False
            frmActivityLog.sMyLog = "This version of AccuCite has expired"

            Exit Sub

        End If
        ' This check only warns; startup goes on to create the panes.
        If Now.Subtract(#11/30/2010 11:59:59 PM#).TotalSeconds > 0 Then
            MsgBox("This version of AccuCite will expire on Dec 31st")
            frmActivityLog.sMyLog = "This version of AccuCite will expire on Dec 31st"
        End If

        ' On first run a new GUID is stored in settings and saved, so later sessions reuse it;
        ' both branches produce the same Email(guid) form.
        If My.Settings.UniqueID = "" Then
            UniqueID = Guid.NewGuid.ToString
            My.Settings.UniqueID = UniqueID
            My.Settings.Save()
            UniqueID = My.Resources.Email & "(" & UniqueID & ")"
        Else
            UniqueID = My.Resources.Email & "(" & My.Settings.UniqueID & ")"
        End If

        tpcPubmed = New Pubmed()
        ' With no window argument, the pane attaches to the window that is active when the add-in
        ' loads.
        tpPubmed = CustomTaskPanes.Add(tpcPubmed, "Pubmed")
        tpcPubmed.nudFontSize.Value = 18

        tpcCiteManager = New CiteManager
        tpCiteManager = CustomTaskPanes.Add(tpcCiteManager, "Cite Manager")
        tpCiteManager.Width = CitManWidth

        tpcRefMan = New RefMan
        tpRefMan = CustomTaskPanes.Add(tpcRefMan, "Ref Manager")

    End Sub
    ''' <summary>
    ''' Syncing the toggle from Visible means closing a pane with its own close button also unchecks
    ''' its ribbon toggle.
    ''' </summary>
    Private Sub tpPubmed_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpPubmed.VisibleChanged
        Globals.Ribbons.FS_FixAbbrev.tglPubmed.Checked = tpPubmed.Visible

    End Sub
    Private Sub tpCiteManager_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpCiteManager.VisibleChanged
        Globals.Ribbons.FS_FixAbbrev.tglCiteManager.Checked = tpCiteManager.Visible

    End Sub
    Private Sub tpRefMan_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpRefMan.VisibleChanged
        Globals.Ribbons.FS_FixAbbrev.tglRefMan.Checked = tpRefMan.Visible
        ' Only when both controls are visible and the Cite Manager list has a selection (index
        ' above -1) is that entry's sDB value copied into the Ref Manager's sRef.
        If tpcRefMan.Visible And tpcCiteManager.Visible Then
            If tpcCiteManager.clbDatabase.SelectedIndex > -1 Then
                RefManReference = tpcCiteManager.sDB(tpcCiteManager.clbDatabase.SelectedIndex)
            End If
        End If

    End Sub

    Private Sub ThisAddIn_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

    End Sub
    ''' <summary>
    ''' Reads and writes sRef on the current Ref Manager control.
    ''' </summary>
    Public Property RefManReference() As String
        Get
            Return tpcRefMan.sRef
        End Get
        Set(ByVal sValue As String)
            tpcRefMan.sRef = sValue
        End Set
    End Property
    Public WriteOnly Property CitManReference() As String
        Set(ByVal sValue As String)
            tpcCiteManager.sRef = sValue
        End Set
    End Property

    ''' <summary>
    ''' MyLogSub and MyLog both assign to the log form's sMyLog; sText is never written back despite
    ''' ByRef.
    ''' </summary>
    Public Sub MyLogSub(ByRef sText As String)
        frmActivityLog.sMyLog = sText

    End Sub
    Public WriteOnly Property MyLog() As String
        Set(ByVal sValue As String)
            frmActivityLog.sMyLog = sValue
        End Set
    End Property
    Public WriteOnly Property SearchPubmed() As String
        Set(ByVal sValue As String)
            tpcPubmed.sST = sValue
        End Set
    End Property

    ''' <summary>
    ''' Removes the existing panes by title and recreates all three bound to the active document
    ''' window; state held in the old controls is not carried over.
    ''' </summary>
    Public Sub TaskPanesThisWindow()
        Dim ctp As CustomTaskPane
        Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        ' Walking backwards keeps removals from shifting the indices of panes not yet visited; an
        ' exception on any single pane is swallowed and the loop continues.
        For x As Integer = CustomTaskPanes.Count - 1 To 0 Step -1
            ctp = CustomTaskPanes(x)
            Try
                If ctp.Title = "Pubmed" Or ctp.Title = "Cite Manager" Or ctp.Title = "Ref Manager" Then
                    CustomTaskPanes.Remove(ctp)
                End If
            Catch ex As Exception

            End Try

        Next

        tpcPubmed = New Pubmed()
        tpPubmed = CustomTaskPanes.Add(tpcPubmed, "Pubmed", doc.ActiveWindow)
        tpcPubmed.nudFontSize.Value = 18

        tpcCiteManager = New CiteManager
        tpCiteManager = CustomTaskPanes.Add(tpcCiteManager, "Cite Manager", doc.ActiveWindow)
        tpCiteManager.Width = CitManWidth

        tpcRefMan = New RefMan
        tpRefMan = CustomTaskPanes.Add(tpcRefMan, "Ref Manager", doc.ActiveWindow)

    End Sub


#Region "Startup and shutdown code generated by VSTO Designer"
    ''' <summary>
    ''' Sets Application and Globals.ThisAddIn, and creates the pane collection, before Startup
    ''' runs, so the Startup handler can use both.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Word.Application)(GetType(Microsoft.Office.Interop.Word.Application), "Application")
        Globals.ThisAddIn = Me
        System.Windows.Forms.Application.EnableVisualStyles()
        InitializeCachedData()
        InitializeControls()
        InitializeComponents()
        InitializeData()
    End Sub
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub
    Protected Overrides Sub InitializeDataBindings()
        BeginInitialization()
        BindToData()
        EndInitialization()
    End Sub
    Private Sub InitializeCachedData()
        If MyBase.DataHost Is Nothing Then
            Return
        End If
        If MyBase.DataHost.IsCacheInitialized Then
            MyBase.DataHost.FillCachedData(Me)
        End If
    End Sub
    Private Sub InitializeData()
    End Sub
    Private Sub BindToData()
    End Sub
    Private Sub StartCaching(ByVal MemberName As String)
        MyBase.DataHost.StartCaching(Me, MemberName)
    End Sub
    Private Sub StopCaching(ByVal MemberName As String)
        MyBase.DataHost.StopCaching(Me, MemberName)
    End Sub
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return MyBase.DataHost.IsCached(Me, MemberName)
    End Function
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()

    End Sub
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()

    End Sub
    Private Sub InitializeControls()
        ' The CustomTaskPanes collection exists from this point, which is what lets
        ' ThisAddIn_Startup add panes.
        Me.CustomTaskPanes = New Microsoft.Office.Tools.CustomTaskPaneCollection(Me.ItemProvider, Me.HostContext, "CustomTaskPanes", Me, "CustomTaskPanes")
    End Sub
    Private Sub InitializeComponents()
    End Sub
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return MyBase.DataHost.NeedsFill(Me, MemberName)
    End Function
    Protected Overrides Sub OnShutdown()
        ' Disposes the pane collection before the base shutdown logic runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub
#End Region

End Class
