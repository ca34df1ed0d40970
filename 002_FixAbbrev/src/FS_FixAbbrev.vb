Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' The add-in's ribbon: a toggle for each task pane and a button that builds the panes in the
''' active document's window.
''' </summary>
Public Class FS_FixAbbrev
    Inherits OfficeRibbon

    ''' <summary>
    ''' Each toggle copies its Checked state to the Visible property of one task pane held by
    ''' Globals.ThisAddIn. Nothing shown here sets Checked from the panes.
    ''' </summary>
    Friend WithEvents tglPubmed As RibbonToggleButton
    Friend WithEvents tglCiteManager As RibbonToggleButton
    Friend WithEvents tglRefMan As RibbonToggleButton
    Friend WithEvents btnTPHere As RibbonButton

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.tglPubmed = New RibbonToggleButton With {.Name = "tglPubmed", .Label = "Pubmed"}
        Me.tglCiteManager = New RibbonToggleButton With {.Name = "tglCiteManager", .Label = "Cite Manager"}
        Me.tglRefMan = New RibbonToggleButton With {.Name = "tglRefMan", .Label = "Ref Manager"}
        Me.btnTPHere = New RibbonButton With {.Name = "btnTPHere", .Label = "Panes here"}
        Me.Items.AddRange(New RibbonControl() {Me.tglPubmed, Me.tglCiteManager, Me.tglRefMan, Me.btnTPHere})
    End Sub

    Private Sub tglPubmed_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles tglPubmed.Click
        ' Visible takes the state the toggle has after the click: a checked toggle shows the pane
        ' and an unchecked one hides it.
        Globals.ThisAddIn.TaskPanePubmed.Visible = tglPubmed.Checked
    End Sub

    Private Sub tglCiteManager_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles tglCiteManager.Click
        Globals.ThisAddIn.TaskPaneCiteManager.Visible = tglCiteManager.Checked
    End Sub

    Private Sub tglRefMan_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles tglRefMan.Click
        Globals.ThisAddIn.TaskPaneRefMan.Visible = tglRefMan.Checked
    End Sub

    Private Sub btnTPHere_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles btnTPHere.Click
        ' The button passes no window or document; the add-in's TaskPanesThisWindow builds the
        ' panes.
        Globals.ThisAddIn.TaskPanesThisWindow()
    End Sub

End Class

''' <summary>
''' The add-in's ribbons, reached through Globals.Ribbons.
''' </summary>
Friend NotInheritable Class ThisRibbonCollection

    Private ReadOnly oFS_FixAbbrev As FS_FixAbbrev

    ''' <summary>
    ''' The ribbon is built once, when the collection is constructed, and the property below always
    ''' returns that same instance.
    ''' </summary>
    Friend Sub New()
        oFS_FixAbbrev = New FS_FixAbbrev()
    End Sub

    Friend ReadOnly Property FS_FixAbbrev() As FS_FixAbbrev
        Get
            Return oFS_FixAbbrev
        End Get
    End Property

End Class
