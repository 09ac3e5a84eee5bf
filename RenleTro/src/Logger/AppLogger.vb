Imports System.IO
Imports System.Reflection

Namespace Logger

    ''' <summary>Severity of a message, lowest first; a logger writes messages at or above its level.
    ''' Several names share one severity (the callers use them as synonyms).</summary>
    Public Enum LogLevel
        Diag = 0
        Debug = 1
        Info = 2
        Information = 2
        Normal = 2
        Warn = 3
        Warning = 3
        ErrorWarning = 4
        Err = 5
        [Error] = 5
        Minimal = 5
        Exception = 6
        CriticalError = 7
        Fatal = 8
    End Enum

    ''' <summary>The part of the program a thread logs for.</summary>
    Public Enum AppLogRole
        CALVENEX
    End Enum

    ''' <summary>Appends readable lines (time, level, thread, message) to a log file beside the
    ''' settings: CommonApplicationData\Company\Product\Product.log of the running program.</summary>
    Public Class FileLogger
        Private Shared ReadOnly FileLock As New Object

        Public ReadOnly Level As LogLevel
        Public ReadOnly FileName As String

        Public Sub New(ByVal Level As LogLevel)
            Me.Level = Level
            Dim asm As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
            Dim company = asm.GetCustomAttribute(Of AssemblyCompanyAttribute)()
            Dim product = asm.GetCustomAttribute(Of AssemblyProductAttribute)()
            Dim productName As String = If(product Is Nothing OrElse product.Product = "", asm.GetName().Name, product.Product)
            Dim dir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            If company IsNot Nothing AndAlso company.Company <> "" Then
                dir = Path.Combine(dir, Utility.Misc.RemoveIllegalCharsInFileName(company.Company.Trim(), "_"))
            End If
            dir = Path.Combine(dir, Utility.Misc.RemoveIllegalCharsInFileName(productName.Trim(), "_"))
            Directory.CreateDirectory(dir)
            FileName = Path.Combine(dir, Utility.Misc.RemoveIllegalCharsInFileName(productName.Trim(), "_") & ".log")
        End Sub

        Private Shared ReadOnly LevelNames() As String = {"DIAG", "DEBUG", "INFO", "WARNING", "ERRORWARNING", "ERROR", "EXCEPTION", "CRITICAL", "FATAL"}

        Public Sub Write(ByVal Level As LogLevel, ByVal Message As String)
            Dim t = Global.System.Threading.Thread.CurrentThread
            Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1,-13} [{2}] {3}", Date.Now, LevelNames(Level),
                                               If(t.Name, t.ManagedThreadId.ToString()), Message)
            SyncLock FileLock
                File.AppendAllText(FileName, line & Environment.NewLine)
            End SyncLock
        End Sub
    End Class

    ''' <summary>The program's loggers; every message goes to each of them.</summary>
    Public Module AppLogger
        Private ReadOnly Loggers As New List(Of FileLogger)

        Public Sub Clear()
            SyncLock Loggers
                Loggers.Clear()
            End SyncLock
        End Sub

        Public Sub Add(ByVal Logger As FileLogger)
            SyncLock Loggers
                Loggers.Add(Logger)
            End SyncLock
        End Sub

        ''' <summary>Logs the message to each logger whose level is at or below Level.</summary>
        Public Sub LogMsg(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
            Write(Level, False, Format, Args)
        End Sub

        ''' <summary>Logs the message to every logger whatever its level.</summary>
        Public Sub LogMsgUncond(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
            Write(Level, True, Format, Args)
        End Sub

        Private Sub Write(ByVal Level As LogLevel, ByVal Always As Boolean, ByVal Format As String, ByVal Args() As Object)
            Dim targets As FileLogger()
            SyncLock Loggers
                targets = Loggers.Where(Function(l) Always OrElse Level >= l.Level).ToArray()
            End SyncLock
            If targets.Length = 0 Then Return
            Dim msg As String
            Try
                msg = If(Args Is Nothing OrElse Args.Length = 0, Format, String.Format(Format, Args))
            Catch ex As FormatException
                msg = Format & " " & String.Join(" ", Args)
            End Try
            For Each l In targets
                Try
                    l.Write(Level, msg)
                Catch ex As Exception
                    ' A log file that cannot be written must not stop the program.
                End Try
            Next
        End Sub
    End Module

End Namespace
