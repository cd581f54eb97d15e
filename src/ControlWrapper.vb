''' <summary>
''' The members that every control wrapper has: the wrapped control, its tag and name, redraw,
''' and the calls onto the control's thread.
''' </summary>
Public MustInherit Class ControlWrapper(Of T)

    Public Sub New(control As T)
        Me.ControlInstance = control
    End Sub

    Public ReadOnly Property ControlInstance As T

    Public MustOverride Function GetTag(controlInstance_in As T) As Object
    Public MustOverride Sub SetTag(controlInstance_in As T, value As Object)
    Public MustOverride Function GetName(controlInstance_in As T) As String
    Public MustOverride Sub ForceRedraw()

#Region "RedrawControl handling"

    Public MustOverride Function GetInvokeRequired(controlInstance_in As T) As Boolean
    Public MustOverride Function BeginInvoke(controlInstance_in As T, method As [Delegate], ParamArray args() As Object) As System.IAsyncResult
    Public MustOverride Function Invoke(controlInstance_in As T, method As [Delegate], ParamArray args() As Object) As Object

#End Region

End Class

''' <summary>
''' The log text box as the info system uses it, whatever control stands behind it.
''' </summary>
Public MustInherit Class TextBoxControlWrapper(Of T)
    Inherits ControlWrapper(Of T)

    Public Sub New(control As T)
        MyBase.New(control)
    End Sub

    Public MustOverride Property Text As String
    Public MustOverride ReadOnly Property TextLength As Integer
    Public MustOverride ReadOnly Property EstimatedTextLength As Integer
    Public MustOverride Sub AppendText(textToAppend As String)
    Public MustOverride Property BackColor As Color
    Public MustOverride Property ForeColor As Color
    Public MustOverride Sub Clear()
    Public MustOverride Sub SetupDefault()

End Class

''' <summary>
''' The status bar as the info system uses it: panels by index, and the progress panel.
''' </summary>
Public MustInherit Class StatusBarControlWrapper(Of T)
    Inherits ControlWrapper(Of T)

    Public Sub New(control As T)
        MyBase.New(control)
    End Sub

    Public MustOverride Function GetPanelIsVisible(panelIndex As Integer) As Boolean
    Public MustOverride Sub SetPanelIsVisible(panelIndex As Integer, isVisible As Boolean)
    Public MustOverride Sub SetPanelSizingMode(panelIndex As Integer, sizingMode_in As StatusBarPanelSizingMode)
    Public MustOverride Function GetPanelText(panelIndex As Integer) As String
    Public MustOverride Sub SetPanelText(panelIndex As Integer, text As String)
    Public MustOverride Sub SetPanelBackColor(panelIndex As Integer, newColor As Color)
    Public MustOverride Sub SetProgressValue(value As Integer)
    Public MustOverride Sub GetProgressValues(ByRef value As Integer, ByRef minValue As Integer, ByRef maxValue As Integer, ByRef marqueeStepWidth As Integer)
    Public MustOverride Property ProgressPanelLabelIsVisible As Boolean
    Public MustOverride Sub ProgressBarMarqueeLoopStarted()

End Class

''' <summary>
''' How a status bar panel takes its width. The numbers match the status bar's PanelSizingMode,
''' since the wrapper converts by number.
''' </summary>
Public Enum StatusBarPanelSizingMode
    Fixed = 0
    Automatic = 1
    Spring = 2
    Adjustable = 3
End Enum
