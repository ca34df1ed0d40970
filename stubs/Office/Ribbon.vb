' Stand-in for the Office ribbon runtime (Microsoft.Office.Tools.Ribbon): not the real ribbon. A ribbon
' holds buttons and toggle buttons; the host shows them with the Enabled and Checked states the add-in
' sets, and a click on one raises its Click.

Namespace Global.Microsoft.Office.Tools.Ribbon

    Public Class RibbonControlEventArgs
        Inherits EventArgs
        Public ReadOnly Property Control As RibbonControl
        Public Sub New(ByVal ctl As RibbonControl)
            Control = ctl
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Private bEnabled As Boolean = True
        Public Property Name As String = ""
        Public Property Label As String = ""

        ''' <summary>Raised when Enabled or Checked changes, so that the host shows it.</summary>
        Public Event Changed As EventHandler

        Public Property Enabled As Boolean
            Get
                Return bEnabled
            End Get
            Set(ByVal value As Boolean)
                bEnabled = value
                OnChanged()
            End Set
        End Property

        Protected Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>What the host does when the user clicks the control (a disabled one takes no click there).</summary>
        Public MustOverride Sub PerformClick()
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Event Click As EventHandler(Of RibbonControlEventArgs)

        Public Overrides Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonToggleButton
        Inherits RibbonControl
        Private bChecked As Boolean
        Public Event Click As EventHandler(Of RibbonControlEventArgs)

        Public Property Checked As Boolean
            Get
                Return bChecked
            End Get
            Set(ByVal value As Boolean)
                bChecked = value
                OnChanged()
            End Set
        End Property

        ''' <summary>A click turns the toggle over, then raises Click.</summary>
        Public Overrides Sub PerformClick()
            Checked = Not Checked
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    ''' <summary>The base of an add-in's ribbon: the host reads its controls from Items.</summary>
    Public Class OfficeRibbon
        Public ReadOnly Property Items As New List(Of RibbonControl)

        ''' <summary>Every ribbon made in this process, for the host to show.</summary>
        Public Shared ReadOnly Loaded As New List(Of OfficeRibbon)

        Public Sub New()
            Loaded.Add(Me)
        End Sub
    End Class

End Namespace
