' Stand-in for the caller's debug-settings class JF.Tools.JF_Appl_DebugSetting_cls, which is
' not part of this project. The library only creates and keeps it, so it holds nothing.
Namespace JF.Tools

    ''' <summary>
    ''' The application's debug settings, as the info system keeps them.
    ''' </summary>
    Public Class JF_Appl_DebugSetting_cls
    End Class

End Namespace
