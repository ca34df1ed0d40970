' Stand-in for the Office add-in runtime (Microsoft.Office.Tools, Microsoft.VisualStudio.Tools): not the
' real runtime. The host makes its calls through IOfficeEntryPoint; task panes show their UserControl in
' the host window's pane area, when a host window has set one.

Namespace Global.Microsoft.VisualStudio.Tools.Office
    ''' <summary>The calls a host makes on an add-in, in this order; OnShutdown at the end.</summary>
    Public Interface IOfficeEntryPoint
        Sub Initialize()
        Sub InitializeDataBindings()
        Sub FinishInitialization()
        Sub OnShutdown()
    End Interface
End Namespace

Namespace Global.Microsoft.VisualStudio.Tools.Applications.Runtime
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute
        Public Sub New(ByVal index As Integer)
        End Sub
    End Class
End Namespace

' Imported by the add-in's files, with nothing in them used.
Namespace Global.Microsoft.Office.Core
    Public Enum MsoButtonSetup
        msoButtonSetup
    End Enum
End Namespace
Namespace Global.Microsoft.Office.Tools.Word
    Public NotInheritable Class NamespaceMarker
    End Class
End Namespace
Namespace Global.Microsoft.VisualStudio.Tools.Word
    Public NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace Global.Microsoft.Office.Tools

    Public MustInherit Class AddIn
        Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint

        ''' <summary>The Word Application that the host hands in before its calls.</summary>
        Public Shared HostApplication As Object

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(ByVal primaryCookie As String, ByVal identifier As String)
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Protected Function GetHostItem(Of T)(ByVal type As Type, ByVal name As String) As T
            Return CType(HostApplication, T)
        End Function

        ''' <summary>No cached data host here.</summary>
        Protected ReadOnly Property DataHost As Object
            Get
                Return Nothing
            End Get
        End Property

        Protected ReadOnly Property ItemProvider As Object
            Get
                Return Nothing
            End Get
        End Property

        Protected ReadOnly Property HostContext As Object
            Get
                Return Nothing
            End Get
        End Property

        Private Sub EntryInitialize() Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint.Initialize
            Initialize()
        End Sub

        Private Sub EntryInitializeDataBindings() Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint.InitializeDataBindings
            InitializeDataBindings()
        End Sub

        Private Sub EntryFinishInitialization() Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint.FinishInitialization
            FinishInitialization()
        End Sub

        Private Sub EntryOnShutdown() Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint.OnShutdown
            OnShutdown()
        End Sub
    End Class

    Public Class CustomTaskPane
        Public ReadOnly Property Control As UserControl
        Public ReadOnly Property Title As String
        Public ReadOnly Property Window As Object
        Private bVisible As Boolean
        Public Event VisibleChanged As EventHandler

        Friend Sub New(ByVal ctl As UserControl, ByVal sTitle As String, ByVal oWindow As Object)
            Control = ctl
            Title = sTitle
            Window = oWindow
            ctl.Visible = False
        End Sub

        Public Property Visible As Boolean
            Get
                Return bVisible
            End Get
            Set(ByVal value As Boolean)
                If value = bVisible Then Return
                bVisible = value
                Control.Visible = value
                CustomTaskPaneCollection.ShowInHost(Me)
                RaiseEvent VisibleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return Control.Width
            End Get
            Set(ByVal value As Integer)
                Control.Width = value
            End Set
        End Property
    End Class

    Public Class CustomTaskPaneCollection
        Implements IDisposable
        Private ReadOnly aPanes As New List(Of CustomTaskPane)

        ''' <summary>The host window's pane area; visible panes stand in it. Nothing where no window shows them.</summary>
        Public Shared HostPaneArea As Control

        Public Sub New(ByVal itemProvider As Object, ByVal hostContext As Object, ByVal name As String, ByVal owner As Object, ByVal memberName As String)
        End Sub

        Public Function Add(ByVal control As UserControl, ByVal title As String, Optional ByVal window As Object = Nothing) As CustomTaskPane
            Dim pane As New CustomTaskPane(control, title, window)
            aPanes.Add(pane)
            Return pane
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return aPanes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CustomTaskPane
            Get
                Return aPanes(nIndex)
            End Get
        End Property

        Public Function Remove(ByVal pane As CustomTaskPane) As Boolean
            pane.Visible = False
            pane.Control.Dispose()
            Return aPanes.Remove(pane)
        End Function

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each pane As CustomTaskPane In aPanes.ToArray()
                Remove(pane)
            Next
        End Sub

        Friend Shared Sub ShowInHost(ByVal pane As CustomTaskPane)
            If HostPaneArea Is Nothing Then Return
            If pane.Visible Then
                pane.Control.Dock = DockStyle.Left
                HostPaneArea.Controls.Add(pane.Control)
            Else
                HostPaneArea.Controls.Remove(pane.Control)
            End If
        End Sub
    End Class

End Namespace
