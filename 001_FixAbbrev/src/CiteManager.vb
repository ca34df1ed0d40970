' Holds part of a Windows Forms user control whose reference list, context menu, toolbar buttons,
' format combo boxes, search box and timers are declared as WithEvents fields, so any procedure
' with a Handles clause is bound to whichever instance the field currently holds. Beside the
' controls, the class keeps shared state for other code to read and set: selection indices, merge
' and check flags, fixed-size string arrays, an ArrayList, worker thread handles and timestamps.
' The constructor must run InitializeComponent before the control is used. Dispose releases the
' components container and then always hands off to the base UserControl.
Imports Word = Microsoft.Office.Interop.Word

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because this field is WithEvents, assigning a different ContextMenuStrip to it moves every
    ''' Handles-bound handler to the new instance and detaches them from the old one.
    ''' </summary>
    Friend WithEvents CLBdatabaseMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyPDFPath As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertInDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HighlightInDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetInTaskpaneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateReferenceFromPubmedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectToMergeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MergeWithSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartCheckingPDFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindThisReferenceInDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteReferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromThisListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromBothToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddBlankReferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckMarksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StopCheckingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DocumentSelectionInDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectedFromDocumentSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetReferencesFromDocumentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetReferenceFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportListbetaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblDesignCitationFormat As System.Windows.Forms.Label
    Friend WithEvents lblDesignImportFormat As System.Windows.Forms.Label
    Friend WithEvents cmbToFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblExcecuteImportFormat As System.Windows.Forms.Label
    Friend WithEvents cmbImportFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tsbErrorLog As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbFixes As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblTryAll As System.Windows.Forms.Label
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
    ''' <summary>
    ''' Timer events are raised on the UI thread, so handlers bound to this and the other WinForms
    ''' timers can touch controls directly.
    ''' </summary>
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

#Region "Declarations"

    ''' <summary>
    ''' Setting this field directly never raises sRefChanged, because only code that runs RaiseEvent
    ''' can raise it.
    ''' </summary>
    Dim _sRef As String 'Dim sRef as string instead of this, this needed because for our customized sRef I wanted to raise the sRefChanged Event
    ''' <summary>
    ''' Declared with the standard EventHandler signature, so subscribers receive the sender and an
    ''' EventArgs.
    ''' </summary>
    Public Event sRefChanged As EventHandler
    ''' <summary>
    ''' Starts as True, so any test of this flag sees True until some code clears it.
    ''' </summary>
    Public bInternalChange As Boolean = True
    Public bEN As Boolean = False
    Public sCITE As String = "FS"
    Public itemFromIndex As Integer
    Public itemToIndex As Integer
    Public bInternalSelectionChange As Boolean = False
    ''' <summary>
    ''' c0 is the null character and c1 is the character with code 1. The string constants below are
    ''' built only from these two.
    ''' </summary>
    Private Const c0 As String = vbNullChar
    Private Const c1 As String = ChrW(1)
    Private Const b0 As Byte = 0
    Private Const b1 As Byte = 1
    ''' <summary>
    ''' Seven characters long, every one of them the null character.
    ''' </summary>
    Private Const c0000000 As String = c0 & c0 & c0 & c0 & c0 & c0 & c0
    ''' <summary>
    ''' Eight characters long: ChrW(1) first, then seven null characters. It is therefore one
    ''' character longer than c0000000.
    ''' </summary>
    Private Const c10000000 As String = c1 & c0 & c0 & c0 & c0 & c0 & c0 & c0
    ''' <summary>
    ''' These p constants take the distinct byte values 1 through 6. Adding another one needs a
    ''' value not already in use to stay distinguishable.
    ''' </summary>
    Private Const pHighlight As Byte = 4
    Private Const pPMID As Byte = 3
    Private Const pNotHeading As Byte = 1
    Private Const pPDF As Byte = 2
    Private Const pMarkSelection As Byte = 5
    Private Const pHeadingCollapse As Byte = 6
    Private Const ByteOne As Byte = 1
    Private Const ByteZero As Byte = 0
    Private _bShowRev As Boolean
    ''' <summary>
    ''' cToMergeColor has the same value, 6, as pHeadingCollapse. Code that compares against one of
    ''' them cannot tell it from the other by value alone.
    ''' </summary>
    Private Const cToMergeColor As Byte = 6
    Private Const cHighlight As Byte = 7
    ''' <summary>
    ''' An upper bound of 50 gives 51 slots, indices 0 to 50. Every element starts as Nothing, not
    ''' an empty string. sRefNums and sAbbrevRefs below have the same shape.
    ''' </summary>
    Private sSelectedRefs(50) As String
    Public sRefNums(50) As String
    Private sAbbrevRefs(50) As String
    ''' <summary>
    ''' Created when the field is initialized, so it is an empty ArrayList rather than Nothing. It
    ''' is untyped, so readers must cast its items.
    ''' </summary>
    Public sDB As New ArrayList
    Private bToolBarsOneLine As Boolean = False
    Private bDisableDragDrop As Boolean = False
    Private bUpdateWhenInsertingRef As Boolean = True
    ''' <summary>
    ''' Field initializers run before the constructor body, so this TextBox, and tbImportFormat
    ''' below, already exist when InitializeComponent is called.
    ''' </summary>
    Private tbCitationFormat As New System.Windows.Forms.TextBox
    ''' <summary>
    ''' Stays Nothing until a thread is assigned, so callers must check for Nothing before calling
    ''' Join or IsAlive. The same applies to tImportForm.
    ''' </summary>
    Public t As System.Threading.Thread
    Private oCheckFiles As CheckFiles
    Private ooCompleteCheckingFreePDF As oCompleteCheckingFreePDF
    Private ooCLBDatabaseSetProperty As oCLBDatabaseSetProperty
    Private ooCLBSetProperty As oCLBSetProperty
    Private ooCompleteCheckingUpdate As oCompleteCheckingUpdate
    Public bItemSelectedToMerge As Boolean = False
    Public bCheckOnlySelected As Boolean = False 'Used when CheckingFile, False when AddFile
    Private nItemRightClick As Integer
    ''' <summary>
    ''' The initial -1 is the value WinForms list controls use for no selected index.
    ''' </summary>
    Private nLastSelectedIndex As Integer = -1
    ''' <summary>
    ''' Defaults to yellow until some code changes it.
    ''' </summary>
    Dim clrHighlight As Word.WdColorIndex = Word.WdColorIndex.wdYellow
    Dim cancelExpandCollapse As Boolean = False
    Dim nSelectedIndex As Integer
    Dim bInternalCitationFormatChange As Boolean = False
    Dim nSelectedIndex2 As Integer
    Dim bInternalImportFormatChange As Boolean = False
    Dim tbImportFormat As New System.Windows.Forms.TextBox
    Public tImportForm As System.Threading.Thread
    Dim ooImportListThreadEnd As oImportListThreadEnd
    Dim ooMyLog As oMyLog
    ''' <summary>
    ''' Now is read once, when the instance is constructed. tDiff starts as a zero TimeSpan.
    ''' </summary>
    Dim tTime As DateTime = Now
    Dim tDiff As TimeSpan
    Public bPubmedGreen As Boolean = True
    ''' <summary>
    ''' Until it is assigned, this holds DateTime.MinValue, so Now minus it yields a very large span
    ''' on the first comparison.
    ''' </summary>
    Public timeLastPubmedCall As DateTime

#End Region

    ''' <summary>
    ''' InitializeComponent has to come first, so the WithEvents controls exist before any code uses
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block ensures the base UserControl still disposes its own resources even if
        ' components.Dispose throws.
        Try
            ' When disposing is False, the call comes from finalization and the managed container
            ' is skipped. components is Nothing when no container was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
