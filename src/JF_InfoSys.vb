' Binds the generic info-system base to a TextBox for text output and an UltraStatusBar for status
' panels, using the wrapper classes defined alongside InfoSys_uc. Constructors accept either the
' combined InfoSys_uc control or a separate status bar and text box. A bare status bar is wrapped
' first, and where no debug-settings object is given, a new default one is created. The two
' factory overrides are how the base obtains its control wrappers.
Imports System.ComponentModel
Public Class JF_InfoSys : Inherits InfoSysBase(Of System.Windows.Forms.TextBox, InfragisticsUltraStatusBarControlWrapper, InfoSys_uc)

    Implements IInfoSysPanel


#Region "Constructor"

    ''' <summary>
    ''' Each constructor defaults the print timer to 500 milliseconds.
    ''' </summary>
    Public Sub New(InfoSysPanel As InfoSys_uc, Optional printTimer_ms_p As Integer = 500)
        MyBase.New(InfoSysPanel, printTimer_ms_p)
    End Sub
    ''' <summary>
    ''' Chosen when the settings argument is statically typed Object; a literal Nothing instead
    ''' resolves to the more specific JF_Appl_DebugSetting_cls overload below.
    ''' </summary>
    Public Sub New(InfoSysPanel As InfoSys_uc, DebugSettings_p As Object, Optional printTimer_ms_p As Integer = 500)
        MyBase.New(InfoSysPanel, DebugSettings_p, printTimer_ms_p, True)
    End Sub
    Public Sub New(InfoSysPanel As InfoSys_uc, DebugSettings_p As JF.Tools.JF_Appl_DebugSetting_cls, Optional printTimer_ms_p As Integer = 500)
        MyBase.New(InfoSysPanel, DebugSettings_p, printTimer_ms_p)
    End Sub
    Public Sub New(StatusBarDest_p As Global.Infragistics.Win.UltraWinStatusBar.UltraStatusBar, TextBoxDest_p As System.Windows.Forms.TextBox, Optional printTimer_ms_p As Integer = 500)
        Me.New(StatusBarDest_p, TextBoxDest_p, New JF.Tools.JF_Appl_DebugSetting_cls(), printTimer_ms_p)
    End Sub
    Public Sub New(StatusBar_p As Global.Infragistics.Win.UltraWinStatusBar.UltraStatusBar, TextBox_p As System.Windows.Forms.TextBox, DebugSettings_in As JF.Tools.JF_Appl_DebugSetting_cls, Optional printTimer_ms_p As Integer = 500)
        MyBase.New(New InfragisticsUltraStatusBarControlWrapper(StatusBar_p), TextBox_p, DebugSettings_in, printTimer_ms_p)
    End Sub

#End Region

#Region "control wrappers"

    ''' <summary>
    ''' Returns the TextBox wrapper defined with InfoSys_uc, whose text setter and length estimate
    ''' are described there.
    ''' </summary>
    Protected Overrides Function GetTextBoxControlWrapper(controlInstance As TextBox) As TextBoxControlWrapper(Of System.Windows.Forms.TextBox)
        Return New TextBoxControlWrapper(controlInstance)
    End Function


    Protected Overrides Function GetStatusBarControlWrapper(controlInstance As InfragisticsUltraStatusBarControlWrapper) As StatusBarControlWrapper(Of InfragisticsUltraStatusBarControlWrapper)
        Return New StatusBarControlWrapper(controlInstance)
    End Function

#End Region

#Region "obsolete property"

    ''' <summary>
    ''' The setter rebuilds the status-bar wrapper only when a different bar instance is given;
    ''' assigning the bar already held leaves the current wrapper in place.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("This property is kept for legacy compatibility reasons. Use InfoSys.StatusBar.UltraStatusBar instead.", False)>
    Public Property StatusBar_UltraStatusbar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Get
            Return Me.StatusBar.UltraStatusBar
        End Get
        Set(value As Infragistics.Win.UltraWinStatusBar.UltraStatusBar)
            If Not Object.ReferenceEquals(Me.StatusBar.UltraStatusBar, value) Then
                Me.StatusBar = New InfragisticsUltraStatusBarControlWrapper(value)
            End If
        End Set
    End Property

#End Region

End Class
