Namespace UI
    ''' <summary>Log and file-name strings of the program's start (App).</summary>
    Public NotInheritable Class Session
        ''' <summary>
        ''' Used as a file name rather than a log format, so it takes no placeholder.
        ''' </summary>
        Public Const RecodingStationLastSessionFile As String = "StationConfig"
        ''' <summary>
        ''' Takes one argument for {0}.
        ''' </summary>
        Public Const RecodingStationLastSessionCorrupt As String = "The settings file could not be read; it was kept as a .bak and the defaults were loaded: {0}"
    End Class

    Namespace Kiosk
        ''' <summary>Log strings of the badge reader (BadgeControl).</summary>
        Public NotInheritable Class Session
            ''' <summary>
            ''' Inside UI.Kiosk this Session hides UI.Session, so code there must write UI.Session
            ''' to reach the start strings.
            ''' </summary>
            Public Const KioskBadgeControlErrorInThreadLoop As String = "Badge control: error in the thread loop: {0}"
            Public Const KioskBadgeControlDumpWaitTime As String = "Badge control: {0} ms until inactive"
            Public Const KioskBadgeControlDumpException As String = "Badge control: error computing the inactivity wait: {0}"
            ''' <summary>
            ''' Takes two arguments in order: {0} for DIP1, {1} for DIP2.
            ''' </summary>
            Public Const KioskBadgeControlSwitchState As String = "Badge control: switch state DIP1={0}, DIP2={1}"
        End Class
    End Namespace
End Namespace
