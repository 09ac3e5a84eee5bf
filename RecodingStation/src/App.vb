' Loads the shared station configuration when App is first used; if loading throws, the
' configuration file is renamed to a timestamped backup, loaded again, and a warning is logged.
Imports System.IO
Imports RenleTro.Logger
Imports Westwind.Utilities.Configuration
Imports Recoding_Station.UI.Kiosk

Public Class App
#Region " Shared Members "

    Public Shared Configuration As StationConfiguration

#End Region

#Region " Class Constructor "

    Shared Sub New()

        ' Load app configuration information.
        Configuration = New StationConfiguration()

        Try
            Configuration.Initialize(Nothing, Nothing, Nothing)
        Catch e As Exception
            Dim originalFile As String = DirectCast(Configuration.Provider, ConfigurationFileConfigurationProvider(Of StationConfiguration)).ConfigurationFile
            ' The backup sits beside the original, with a yyyyMMdd.HHmmss stamp so each failure
            ' gets its own name.
            Dim backupFile As String = Path.Combine(Path.GetDirectoryName(originalFile), String.Format("{0}.{1}.bak", UI.Session.RecodingStationLastSessionFile, Now.ToString("yyyyMMdd.HHmmss")))
            ' Moving the file away keeps the retry below from reading it again.
            File.Move(originalFile, backupFile)

            Configuration = New StationConfiguration()
            Configuration.Initialize(Nothing, Nothing, Nothing)

            AppLogger.LogMsgUncond(LogLevel.Warn, UI.Session.RecodingStationLastSessionCorrupt, e)
        End Try
    End Sub

#End Region

End Class
