' Adapts a WinForms TextBox and an UltraStatusBar to the generic info-system base. InfoSys_uc
' hosts both controls and exposes them through the interface members the base reads, while the two
' wrapper subclasses carry out tag, name, text, panel, progress and cross-thread calls on the real
' controls. InfoSys_uc builds its status-bar holder lazily on first access and stores the attached
' JF_InfoSys in a public field. Each wrapper records the control's name when it is constructed and
' checks disposal before most calls, so calls made after the form closes return neutral values
' instead of reaching a disposed control. The Task import lets CompletedTask be written
' unqualified below.
Imports System.Threading.Tasks.Task
Public Class InfoSys_uc : Implements InfoSysBase(Of System.Windows.Forms.TextBox, InfragisticsUltraStatusBarControlWrapper, InfoSys_uc).IInfoSysControl


    ''' <summary>
    ''' Read and written through the interface property InfoSys below, so the base and this control
    ''' share one instance; it stays Nothing until something assigns it.
    ''' </summary>
    Public InfosysObj As Valsalor.InfoSys.JF_InfoSys = Nothing


#Region "UltraStatusbar"



    ''' <summary>
    ''' Backing field for UltraStatusBar_Wrapper; stays Nothing until that property is first read.
    ''' </summary>
    Private ultraStatusBarWrapper As InfragisticsUltraStatusBarControlWrapper


    Public ReadOnly Property InfoSys_TextBox() As TextBox
        Get
            Return Me.TextBox
        End Get
    End Property

    ''' <summary>
    ''' Reading this creates the status-bar holder through UltraStatusBar_Wrapper if it does not
    ''' exist yet.
    ''' </summary>
    Public ReadOnly Property InfoSys_UltraStatusBar() As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Get
            Return Me.UltraStatusBar_Wrapper.UltraStatusBar
        End Get
    End Property


#End Region

    Private SyslogFile_NE_lp As String = ""
    ''' <summary>
    ''' Setting a non-empty value also renames the hosted text box to it, so the text box wrapper's
    ''' GetName reports this value; an empty string is stored but leaves the current name unchanged.
    ''' </summary>
    Public Property SyslogFile_NE As String
        Get
            Return SyslogFile_NE_lp
        End Get
        Set(value As String)
            SyslogFile_NE_lp = value
            If SyslogFile_NE_lp <> "" Then
                Me.TextBox.Name = SyslogFile_NE_lp
            End If
        End Set
    End Property


    ''' <summary>
    ''' Wraps the control's own UltraStatusBar once and returns that same holder on every later
    ''' read, so all callers share one wrapper; the two-argument If only evaluates the New when the
    ''' field is Nothing.
    ''' </summary>
    Private ReadOnly Property UltraStatusBar_Wrapper As InfragisticsUltraStatusBarControlWrapper Implements InfoSysBase(Of TextBox, InfragisticsUltraStatusBarControlWrapper, InfoSys_uc).IInfoSysControl.StatusBarControl
        Get
            Me.ultraStatusBarWrapper = If(Me.ultraStatusBarWrapper, New InfragisticsUltraStatusBarControlWrapper(Me.UltraStatusBar))
            Return Me.ultraStatusBarWrapper
        End Get
    End Property

    ''' <summary>
    ''' Bridges the interface member to the public InfosysObj field. Because that field is typed
    ''' JF_InfoSys, a value assigned here goes through a runtime conversion and must actually be a
    ''' JF_InfoSys.
    ''' </summary>
    Private Property InfoSys As InfoSysBase(Of TextBox, InfragisticsUltraStatusBarControlWrapper, InfoSys_uc) Implements InfoSysBase(Of TextBox, InfragisticsUltraStatusBarControlWrapper, InfoSys_uc).IInfoSysControl.InfosysObj
        Get
            Return Me.InfosysObj
        End Get
        Set(ByVal value As InfoSysBase(Of TextBox, InfragisticsUltraStatusBarControlWrapper, InfoSys_uc))
            Me.InfosysObj = value
        End Set
    End Property

    ''' <summary>
    ''' Hands the base the same text box that InfoSys_TextBox exposes.
    ''' </summary>
    Private ReadOnly Property TextBoxControl As TextBox Implements InfoSysBase(Of TextBox, InfragisticsUltraStatusBarControlWrapper, InfoSys_uc).IInfoSysControl.TextBoxControl
        Get
            Return Me.InfoSys_TextBox
        End Get
    End Property

End Class

''' <summary>
''' Minimal holder that pairs a status bar with a disposal check; the constructor does not test its
''' argument, so a Nothing bar only surfaces later when IsDisposed or the bar itself is read.
''' </summary>
Public Class InfragisticsUltraStatusBarControlWrapper

    Public Sub New(ByVal ultraStatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar)
        _UltraStatusBar = ultraStatusBar
    End Sub

    Private _UltraStatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Public ReadOnly Property UltraStatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Get
            Return Me._UltraStatusBar
        End Get
    End Property

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.UltraStatusBar.IsDisposed
        End Get
    End Property
End Class


''' <summary>
''' Carries out the base's status-bar operations on the wrapped UltraStatusBar. Panels are addressed
''' by index, except the progress bar, which is looked up under the key Progress, so the bar must
''' contain a panel with that key.
''' </summary>
Public Class StatusBarControlWrapper
    Inherits Valsalor.InfoSys.StatusBarControlWrapper(Of InfragisticsUltraStatusBarControlWrapper)

    ''' <summary>
    ''' Captured at construction so GetName can still answer after the bar is disposed.
    ''' </summary>
    Private ReadOnly controlName As String
    Public Sub New(ByVal control As InfragisticsUltraStatusBarControlWrapper)
        MyBase.New(control)
        Me.controlName = control.UltraStatusBar.Name
    End Sub

    Public Overrides Function GetTag(controlInstance_in As InfragisticsUltraStatusBarControlWrapper) As Object
        If controlInstance_in.IsDisposed Then Return Nothing
        Return controlInstance_in.UltraStatusBar.Tag
    End Function
    Public Overrides Sub SetTag(controlInstance_in As InfragisticsUltraStatusBarControlWrapper, value As Object)
        If controlInstance_in.IsDisposed Then Return
        controlInstance_in.UltraStatusBar.Tag = value
    End Sub
    Public Overrides Function GetName(controlInstance_in As InfragisticsUltraStatusBarControlWrapper) As String
        If controlInstance_in.IsDisposed Then Return Me.controlName
        Return controlInstance_in.UltraStatusBar.Name
    End Function
    Public Overrides Sub ForceRedraw()
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.UltraStatusBar.Invalidate()
    End Sub
    ''' <summary>
    ''' Like the other panel members, a disposed bar yields a neutral result (False here, an empty
    ''' string for text) and the setters return without doing anything.
    ''' </summary>
    Public Overrides Function GetPanelIsVisible(panelIndex As Integer) As Boolean
        If Me.ControlInstance.IsDisposed Then Return False
        Return Me.ControlInstance.UltraStatusBar.Panels.Item(panelIndex).Visible
    End Function
    Public Overrides Sub SetPanelIsVisible(panelIndex As Integer, isVisible As Boolean)
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.UltraStatusBar.Panels.Item(panelIndex).Visible = isVisible
    End Sub
    Public Overrides Sub SetPanelSizingMode(panelIndex As Integer, sizingMode_in As StatusBarPanelSizingMode)
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.UltraStatusBar.Panels.Item(panelIndex).SizingMode = sizingMode_in
    End Sub
    Public Overrides Function GetPanelText(panelIndex As Integer) As String
        If Me.ControlInstance.IsDisposed Then Return ""
        Return Me.ControlInstance.UltraStatusBar.Panels.Item(panelIndex).Text
    End Function
    Public Overrides Sub SetPanelText(panelIndex As Integer, text As String)
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.UltraStatusBar.Panels.Item(panelIndex).Text = text
    End Sub
    Public Overrides Sub SetPanelBackColor(panelIndex As Integer, newColor As Color)
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.UltraStatusBar.Panels.Item(panelIndex).Appearance.BackColor = newColor
    End Sub

    Public Overrides Sub SetProgressValue(value As Integer)
        If Me.ControlInstance.IsDisposed Then Return
        Me.ProgressBarInfo.Value = value
    End Sub
    ''' <summary>
    ''' When the bar is disposed the ByRef arguments keep whatever the caller passed in, so callers
    ''' should preset sensible defaults. SegmentWidth is reported as the marquee step width.
    ''' </summary>
    Public Overrides Sub GetProgressValues(ByRef value As Integer, ByRef minValue As Integer, ByRef maxValue As Integer, ByRef marqueeStepWidth As Integer)
        If Me.ControlInstance.IsDisposed Then Return
        Dim pBar As Infragistics.Win.UltraWinStatusBar.ProgressBarInfo = Me.ProgressBarInfo
        value = pBar.Value
        minValue = pBar.Minimum
        maxValue = pBar.Maximum
        marqueeStepWidth = pBar.SegmentWidth
    End Sub
    Public Overrides Property ProgressPanelLabelIsVisible As Boolean
        Get
            If Me.ControlInstance.IsDisposed Then Return False
            Return Me.ProgressBarInfo.ShowLabel
        End Get
        Set(value As Boolean)
            If Me.ControlInstance.IsDisposed Then Return
            Me.ProgressBarInfo.ShowLabel = value
        End Set
    End Property
    ''' <summary>
    ''' Resets the progress bar's appearance when a marquee loop begins.
    ''' </summary>
    Public Overrides Sub ProgressBarMarqueeLoopStarted()
        If Me.ControlInstance.IsDisposed Then Return
        Me.ProgressBarInfo.ResetAppearance()
    End Sub
    ''' <summary>
    ''' Looked up again on every access rather than cached, so it always follows the bar's current
    ''' panel collection.
    ''' </summary>
    Private ReadOnly Property ProgressBarInfo As Infragistics.Win.UltraWinStatusBar.ProgressBarInfo
        Get
            Return Me.ControlInstance.UltraStatusBar.Panels.Item("Progress").ProgressBarInfo
        End Get
    End Property

#Region "RedrawControl handling"

    ''' <summary>
    ''' A disposed bar reports False, so no marshaling to its thread is requested.
    ''' </summary>
    Public Overrides Function GetInvokeRequired(controlInstance_in As InfragisticsUltraStatusBarControlWrapper) As Boolean
        If Me.ControlInstance.IsDisposed Then Return False
        Return controlInstance_in.UltraStatusBar.InvokeRequired
    End Function

    ''' <summary>
    ''' For a disposed bar this returns an already completed Task, which implements IAsyncResult, so
    ''' callers receive a finished result rather than Nothing and nothing is queued; otherwise the
    ''' delegate is queued on the bar's UI thread.
    ''' </summary>
    Public Overrides Function BeginInvoke(controlInstance_in As InfragisticsUltraStatusBarControlWrapper, method As [Delegate], ParamArray args() As Object) As System.IAsyncResult
        If Me.ControlInstance.IsDisposed Then Return CompletedTask
        Return controlInstance_in.UltraStatusBar.BeginInvoke(method, args)
    End Function

    ''' <summary>
    ''' Runs the delegate synchronously on the bar's UI thread and returns its result; a disposed
    ''' bar returns Nothing without running it.
    ''' </summary>
    Public Overrides Function Invoke(controlInstance_in As InfragisticsUltraStatusBarControlWrapper, method As [Delegate], ParamArray args() As Object) As Object
        If Me.ControlInstance.IsDisposed Then Return Nothing
        Return controlInstance_in.UltraStatusBar.Invoke(method, args)
    End Function

#End Region

End Class

''' <summary>
''' Text-box counterpart of the status-bar wrapper, with the same disposal guards plus a running
''' estimate of the text length.
''' </summary>
Public Class TextBoxControlWrapper
    Inherits Valsalor.InfoSys.TextBoxControlWrapper(Of TextBox)

    ''' <summary>
    ''' Captured at construction so GetName can still answer after the text box is disposed.
    ''' </summary>
    Private ReadOnly controlName As String
    Public Sub New(ByVal control As TextBox)
        MyBase.New(control)
        Me.controlName = control.Name
    End Sub

    Public Overrides Function GetTag(controlInstance_in As TextBox) As Object
        If controlInstance_in.IsDisposed Then Return Nothing
        Return controlInstance_in.Tag
    End Function
    Public Overrides Sub SetTag(controlInstance_in As TextBox, value As Object)
        If controlInstance_in.IsDisposed Then Return
        controlInstance_in.Tag = value
    End Sub
    Public Overrides Function GetName(controlInstance_in As TextBox) As String
        If controlInstance_in.IsDisposed Then Return Me.controlName
        Return controlInstance_in.Name
    End Function
    Public Overrides Sub ForceRedraw()
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.Invalidate()
    End Sub


    ''' <summary>
    ''' The setter goes through Clear and AppendText rather than assigning Text directly, so the
    ''' length estimate is reset and then recounted together with the content.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            If Me.ControlInstance.IsDisposed Then Return ""
            Return Me.ControlInstance.Text
        End Get
        Set(value As String)
            If Me.ControlInstance.IsDisposed Then Return
            Me.Clear()
            Me.AppendText(value)
        End Set
    End Property

    Public Overrides ReadOnly Property TextLength As Integer
    Get
        If Me.ControlInstance.IsDisposed Then Return 0
        Return Me.ControlInstance.TextLength
    End Get
    End Property
    
    ''' <summary>
    ''' Sum of the lengths of the strings appended since the last Clear, kept without reading the
    ''' control. Example: Clear, then AppendText("abc") and AppendText("de"), gives 5. It counts
    ''' only what was passed in, so it can differ from TextLength if the control's text changes in
    ''' other ways.
    ''' </summary>
    Private estimatedTextLengthLp As Integer
    Public Overrides ReadOnly Property EstimatedTextLength As Integer
        Get
            If Me.ControlInstance.IsDisposed Then Return 0
            Return Me.estimatedTextLengthLp
        End Get
    End Property

    Public Overrides Sub AppendText(textToAppend As String)
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.AppendText(textToAppend)
        ' Null or empty strings add nothing to the estimate.
        If Not String.IsNullOrEmpty(textToAppend) Then _
            Me.estimatedTextLengthLp += textToAppend.Length
    End Sub
    Public Overrides Property BackColor As Color
        Get
            Return Me.ControlInstance.BackColor
        End Get
        Set(value As Color)
            Me.ControlInstance.BackColor = value
        End Set
    End Property
    Public Overrides Property ForeColor As Color
        Get
            Return Me.ControlInstance.ForeColor
        End Get
        Set(value As Color)
            Me.ControlInstance.ForeColor = value
        End Set
    End Property
    Public Overrides Sub Clear()
        If Me.ControlInstance.IsDisposed Then Return
        Me.ControlInstance.Clear()
        ' Reset together with the control so the estimate restarts at zero.
        Me.estimatedTextLengthLp = 0

    End Sub
    ''' <summary>
    ''' Configures the box as a log view: multiline, accepting Enter and Tab as input, and without
    ''' word wrap so long lines scroll sideways using both scroll bars.
    ''' </summary>
    Public Overrides Sub SetupDefault()
        If Me.ControlInstance.IsDisposed Then Return
        With Me.ControlInstance
            .Multiline = True
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AcceptsReturn = True
            .AcceptsTab = True
            .WordWrap = False
        End With
    End Sub


#Region "RedrawControl handling"

    Public Overrides Function GetInvokeRequired(controlInstance_in As TextBox) As Boolean
        If Me.ControlInstance.IsDisposed Then Return False
        Return controlInstance_in.InvokeRequired
    End Function

    Public Overrides Function BeginInvoke(controlInstance_in As TextBox, method As [Delegate], ParamArray args() As Object) As System.IAsyncResult
        ' Returns the same completed Task as the status-bar wrapper when the box is disposed.
        If Me.ControlInstance.IsDisposed Then Return CompletedTask
        Return controlInstance_in.BeginInvoke(method, args)
    End Function

    Public Overrides Function Invoke(controlInstance_in As TextBox, method As [Delegate], ParamArray args() As Object) As Object
        If Me.ControlInstance.IsDisposed Then Return Nothing
        Return controlInstance_in.Invoke(method, args)
    End Function

#End Region

End Class
