' A designer-generated partial half of a Windows Forms user control that declares the control's
' child widgets and its shared state. The widgets include menu items, text boxes, labels, layout
' panels, timers and toolbar buttons. The state includes reference arrays, toolbar flags,
' bit-position constants, a highlight colour, worker thread handles and Pubmed timing fields. The
' constructor builds the widgets through InitializeComponent. Dispose releases the designer's
' component container before handing off to the base UserControl.
Imports System.ComponentModel
Imports Word = Microsoft.Office.Interop.Word

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers attach through Handles clauses, and assigning a new instance
    ''' to one of these fields moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents AllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbPDFDLTimeOut As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbPubmedWebString As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblDefaultPubmedString As System.Windows.Forms.Label
    Friend WithEvents lblSavePubmedString As System.Windows.Forms.Label
    Friend WithEvents lblLoadPubmedWebString As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblRemoveSearch As System.Windows.Forms.Label
    Friend WithEvents tbCLBSearch As System.Windows.Forms.TextBox
    Friend WithEvents TimerFilterCLB As System.Windows.Forms.Timer
    Friend WithEvents tsbHideShowSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LinesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SingleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DoubleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerCiteManSizeChange As System.Windows.Forms.Timer
    Friend WithEvents TimerReEnableDragDrop As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblHead1 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents ListOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DocumentOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BothToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveSelectedHereToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TimerPubmed3perS As System.Windows.Forms.Timer

    ''' <summary>
    ''' Private backing value that sits alongside the public sRefChanged event.
    ''' </summary>
    Private _sRef As String
    Public Event sRefChanged As EventHandler
    ''' <summary>
    ''' Starts as True, unlike the other change flags here, which start as False.
    ''' </summary>
    Public bInternalChange As Boolean = True
    Public bEN As Boolean = False
    Public sCITE As String = "FS"
    '
    'sDB contains a list of all reference in the database
    '
    Public itemFromIndex As Integer
    Public itemToIndex As Integer
    Public bInternalSelectionChange As Boolean = False

#Region "References"
    ''' <summary>
    ''' VB array bounds are upper indices, so each of these three arrays holds 51 slots, indexed 0
    ''' through 50.
    ''' </summary>
    Private sSelectedRefs(50) As String
    Public sRefNums(50) As String
    Private sAbbrevRefs(50) As String
    ''' <summary>
    ''' An untyped ArrayList, so entries come back as Object and need casting by whoever reads them.
    ''' </summary>
    Public sDB As New Collections.ArrayList()
#End Region

#Region "Variables for the toolbar"
    Private bToolBarsOneLine As Boolean = False  'This variable determines whether the toolbars are in one or multiple lines; double clicking on the toolbars toggles this boolean
    Private bDisableDragDrop As Boolean = False  'This variable temporarily disables the drag-and-drop event when resizing the panel
    'Insert in listbox, textbox, database
    'Below you can toggle whether to update the listbox, database or text section when entering new databases
    Private bUpdateWhenInsertingRef As Boolean = True
#End Region

#Region "Variables for the CitationFormat"
    ''' <summary>
    ''' Created when the field is initialised, but nothing here adds it to the control's Controls
    ''' collection.
    ''' </summary>
    Private tbCitationFormat As New System.Windows.Forms.TextBox
#End Region

#Region "BitStack"
    ''' <summary>
    ''' c0 is Chr(0) and c1 is Chr(1); the longer constants below are built from these two
    ''' one-character strings at compile time.
    ''' </summary>
    Private Const c0 As String = vbNullChar
    Private Const c1 As String = Chr(1)
    Private Const b0 As Byte = 0
    Private Const b1 As Byte = 1

    ''' <summary>
    ''' c0000000 is seven null characters, and c10000000 is eight characters: Chr(1) followed by
    ''' seven nulls.
    ''' </summary>
    Private Const c0000000 As String = c0 & c0 & c0 & c0 & c0 & c0 & c0
    Private Const c10000000 As String = c1 & c0 & c0 & c0 & c0 & c0 & c0 & c0
    ''' <summary>
    ''' Position constants take the distinct values 1 through 6, with none at 0, so each names a
    ''' separate slot.
    ''' </summary>
    Private Const pHighlight As Byte = 4
    Private Const pPMID As Byte = 3
    Private Const pNotHeading As Byte = 1
    Private Const pPDF As Byte = 2
    Private Const pMarkSelection As Byte = 5
    Private Const pHeadingCollapse As Byte = 6
    Private Const ByteOne As Byte = 1
    Private Const ByteZero As Byte = 0
#End Region

    Private _bShowRev As Boolean
    Private Const cToMergeColor As Byte = 6
    Private Const cHighlight As Byte = 7
    Public t As Threading.Thread
    Private oCheckFiles As CheckFiles
    Private ooCompleteCheckingFreePDF As oCompleteCheckingFreePDF
    Private ooCLBDatabaseSetProperty As oCLBDatabaseSetProperty
    Private ooCLBSetProperty As oCLBSetProperty
    Private ooCompleteCheckingUpdate As oCompleteCheckingUpdate

#Region "Declare Variables for CLBdatabase"
    Public bItemSelectedToMerge As Boolean = False
    Public bCheckOnlySelected As Boolean = False
    Private nItemRightClick As Integer
#End Region
    ''' <summary>
    ''' Starts at -1, the value Windows Forms list boxes use for "no selection".
    ''' </summary>
    Private nLastSelectedIndex As Integer = -1
    ''' <summary>
    ''' Starts from the Byte constant cHighlight (7), which converts to the Word colour-index enum,
    ''' so editing cHighlight changes this starting colour.
    ''' </summary>
    Private clrHighlight As Word.WdColorIndex = cHighlight
    Private cancelExpandCollapse As Boolean = False
#Region "Variables for CitationFormat"
    ''' <summary>
    ''' In VB.NET both names get the Integer type from the single As clause.
    ''' </summary>
    Private nSelectedIndex, nSelectedIndex2 As Integer
    Private bInternalCitationFormatChange As Boolean = False
    Private bInternalImportFormatChange As Boolean = False
    Private tbImportFormat As New System.Windows.Forms.TextBox
    Public tImportForm As Threading.Thread
#End Region
    Private ooImportListThreadEnd As oImportListThreadEnd
    Private ooMyLog As oMyLog
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this holds the time the instance was
    ''' created, just before InitializeComponent runs.
    ''' </summary>
    Private tTime As Date = Now
    Private tDiff As TimeSpan
    Public bPubmedGreen As Boolean = True
    ''' <summary>
    ''' Holds Date.MinValue until something assigns it.
    ''' </summary>
    Public timeLastPubmedCall As Date

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is disposed only on the explicit path (disposing True), and only if it
            ' was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sitting in Finally, the base class still disposes even if disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
