''' <summary>
''' The info system as an application holds it, whatever controls stand behind it.
''' </summary>
Public Interface IInfoSysPanel
    ''' <summary>
    ''' Queues the text as one line of the log. Safe from any thread.
    ''' </summary>
    Sub Print(text As String)
    ''' <summary>
    ''' While on, the progress bar moves one step on each tick of the print timer.
    ''' </summary>
    Property ProgressMarquee As Boolean
End Interface

''' <summary>
''' The generic info system: a log text box filled by a print timer, and a status bar, each
''' reached through a control wrapper that the derived class makes.
''' </summary>
Public MustInherit Class InfoSysBase(Of TTextBox, TStatusBar, THost As InfoSysBase(Of TTextBox, TStatusBar, THost).IInfoSysControl)
    Implements IInfoSysPanel

    ''' <summary>
    ''' A host control that holds a text box and a status bar and keeps the info system made on it.
    ''' </summary>
    Public Interface IInfoSysControl
        ReadOnly Property TextBoxControl As TTextBox
        ReadOnly Property StatusBarControl As TStatusBar
        Property InfosysObj As InfoSysBase(Of TTextBox, TStatusBar, THost)
    End Interface

    Private ReadOnly printQueue As New System.Collections.Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly printTimer As System.Threading.Timer

#Region "Constructor"

    Public Sub New(host_p As THost, Optional printTimer_ms_p As Integer = 500)
        Me.New(host_p, New JF.Tools.JF_Appl_DebugSetting_cls(), printTimer_ms_p)
    End Sub
    ''' <summary>
    ''' Takes debug settings passed as Object and converts them to JF_Appl_DebugSetting_cls. The
    ''' Boolean only tells this form apart.
    ''' </summary>
    Public Sub New(host_p As THost, DebugSettings_p As Object, printTimer_ms_p As Integer, debugSettingsAsObject_p As Boolean)
        Me.New(host_p, CType(DebugSettings_p, JF.Tools.JF_Appl_DebugSetting_cls), printTimer_ms_p)
    End Sub
    Public Sub New(host_p As THost, DebugSettings_p As JF.Tools.JF_Appl_DebugSetting_cls, printTimer_ms_p As Integer)
        Me.New(host_p.StatusBarControl, host_p.TextBoxControl, DebugSettings_p, printTimer_ms_p)
        host_p.InfosysObj = Me
    End Sub
    Public Sub New(StatusBar_p As TStatusBar, TextBox_p As TTextBox, DebugSettings_in As JF.Tools.JF_Appl_DebugSetting_cls, printTimer_ms_p As Integer)
        Me.DebugSettings = DebugSettings_in
        Me.TextBoxWrapper = Me.GetTextBoxControlWrapper(TextBox_p)
        Me.TextBoxWrapper.SetupDefault()
        Me.StatusBar = StatusBar_p
        Me.printTimer = New System.Threading.Timer(AddressOf Me.PrintTimer_Tick, Nothing, printTimer_ms_p, printTimer_ms_p)
    End Sub

#End Region

#Region "controls"

    Public ReadOnly Property DebugSettings As JF.Tools.JF_Appl_DebugSetting_cls
    Public ReadOnly Property TextBoxWrapper As TextBoxControlWrapper(Of TTextBox)
    Public ReadOnly Property StatusBarWrapper As StatusBarControlWrapper(Of TStatusBar)

    ''' <summary>
    ''' Setting another status bar makes a new wrapper for it.
    ''' </summary>
    Public Property StatusBar As TStatusBar
        Get
            Return Me.StatusBarWrapper.ControlInstance
        End Get
        Set(value As TStatusBar)
            Me._StatusBarWrapper = Me.GetStatusBarControlWrapper(value)
        End Set
    End Property

    Protected MustOverride Function GetTextBoxControlWrapper(controlInstance As TTextBox) As TextBoxControlWrapper(Of TTextBox)
    Protected MustOverride Function GetStatusBarControlWrapper(controlInstance As TStatusBar) As StatusBarControlWrapper(Of TStatusBar)

#End Region

#Region "print timer"

    Public Sub Print(text As String) Implements IInfoSysPanel.Print
        Me.printQueue.Enqueue(text & vbCrLf)
    End Sub

    Public Property ProgressMarquee As Boolean Implements IInfoSysPanel.ProgressMarquee

    Private Sub PrintTimer_Tick(state As Object)
        ' One tick at a time: lines are handed to the text box in the order they were queued.
        SyncLock Me.printQueue
            Dim lines As New System.Text.StringBuilder()
            Dim line As String = Nothing
            While Me.printQueue.TryDequeue(line)
                lines.Append(line)
            End While
            If lines.Length > 0 Then
                RunOnControlThread(Me.TextBoxWrapper, New Action(Of String)(AddressOf Me.TextBoxWrapper.AppendText), lines.ToString())
            End If
            If Me.ProgressMarquee Then
                RunOnControlThread(Me.StatusBarWrapper, New Action(AddressOf Me.ProgressMarqueeStep))
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Moves the progress value one step on; past the maximum it starts again at the minimum.
    ''' </summary>
    Private Sub ProgressMarqueeStep()
        Dim value, minValue, maxValue, marqueeStepWidth As Integer
        Me.StatusBarWrapper.GetProgressValues(value, minValue, maxValue, marqueeStepWidth)
        If value + marqueeStepWidth > maxValue Then
            Me.StatusBarWrapper.SetProgressValue(minValue)
            Me.StatusBarWrapper.ProgressBarMarqueeLoopStarted()
        Else
            Me.StatusBarWrapper.SetProgressValue(value + marqueeStepWidth)
        End If
    End Sub

    Private Shared Sub RunOnControlThread(Of T)(wrapper_in As ControlWrapper(Of T), method As [Delegate], ParamArray args() As Object)
        If wrapper_in.GetInvokeRequired(wrapper_in.ControlInstance) Then
            wrapper_in.BeginInvoke(wrapper_in.ControlInstance, method, args)
        Else
            method.DynamicInvoke(args)
        End If
    End Sub

#End Region

End Class
