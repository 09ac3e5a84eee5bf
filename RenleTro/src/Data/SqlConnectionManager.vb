Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Globalization
Imports RenleTro.Logger

Namespace Data

    ''' <summary>One open SQL Server connection with query helpers, and shared helpers that turn
    ''' database values into .NET values and .NET values into SQL literals or parameters.</summary>
    Public Class SqlConnectionManager
        Private mConnection As DbConnection

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return mConnection IsNot Nothing AndAlso mConnection.State = ConnectionState.Open
            End Get
        End Property

        ''' <summary>Closes any open connection and opens ConnectionString (giving up on connecting
        ''' after TimeoutSeconds); False, logged, when it cannot be opened.</summary>
        Public Function OpenDatabase(ByVal ConnectionString As String, Optional ByVal TimeoutSeconds As Integer = 15) As Boolean
            CloseDatabase()
            Try
                mConnection = NewConnection(ConnectionString, TimeoutSeconds)
                mConnection.Open()
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, "Unable to open the database: {0}", ex.Message)
                CloseDatabase()
                Return False
            End Try
        End Function

        Protected Overridable Function NewConnection(ByVal ConnectionString As String, ByVal TimeoutSeconds As Integer) As DbConnection
            Return New SqlConnection(Misc.SetSqlConnectTimeout(ConnectionString, TimeoutSeconds))
        End Function

        Public Sub CloseDatabase()
            If mConnection IsNot Nothing Then mConnection.Dispose()
            mConnection = Nothing
        End Sub

        Protected Function NewCommand(ByVal Sql As String) As DbCommand
            If Not IsOpen Then Throw New InvalidOperationException("The database is not open")
            Dim cmd As DbCommand = mConnection.CreateCommand()
            cmd.CommandText = Sql
            Return cmd
        End Function

        ''' <summary>Runs the query; the caller reads and closes the reader.</summary>
        Public Function ExecuteQuery(ByVal Sql As String) As SqlDataReader
            Return DirectCast(NewCommand(Sql).ExecuteReader(), SqlDataReader)
        End Function

        ''' <summary>Runs the statement and returns the number of rows it changed.</summary>
        Public Function ExecuteNonQuery(ByVal Sql As String) As Integer
            Using cmd = NewCommand(Sql)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Shared Function IsNull(ByVal Value As Object) As Boolean
            Return Value Is Nothing OrElse TypeOf Value Is DBNull
        End Function

        ''' <summary>The value as text, DefaultValue for NULL; Trim removes the padding of fixed-width columns.</summary>
        Public Shared Function GetStringValue(ByVal Value As Object, ByVal DefaultValue As String, Optional ByVal Trim As Boolean = False) As String
            If IsNull(Value) Then Return DefaultValue
            Dim s As String = Convert.ToString(Value, CultureInfo.InvariantCulture)
            Return If(Trim, s.Trim(), s)
        End Function

        Public Shared Function GetIntegerValue(ByVal Value As Object, ByVal DefaultValue As Integer) As Integer
            Return If(IsNull(Value), DefaultValue, Convert.ToInt32(Value, CultureInfo.InvariantCulture))
        End Function

        Public Shared Function GetDecimalValue(ByVal Value As Object, ByVal DefaultValue As Decimal) As Decimal
            Return If(IsNull(Value), DefaultValue, Convert.ToDecimal(Value, CultureInfo.InvariantCulture))
        End Function

        Public Shared Function GetDateValue(ByVal Value As Object, ByVal DefaultValue As Date) As Date
            Return If(IsNull(Value), DefaultValue, Convert.ToDateTime(Value, CultureInfo.InvariantCulture))
        End Function

        Public Shared Function GetBooleanValue(ByVal Value As Object, ByVal DefaultValue As Boolean) As Boolean
            Return If(IsNull(Value), DefaultValue, Convert.ToBoolean(Value, CultureInfo.InvariantCulture))
        End Function

        ''' <summary>A quoted SQL literal of at most MaxLength characters, quotes doubled; Nothing
        ''' gives NULL when AllowNull, else the empty string.</summary>
        Public Shared Function AsValueString(ByVal Value As String, ByVal MaxLength As Integer, ByVal AllowNull As Boolean) As String
            If Value Is Nothing Then
                If AllowNull Then Return "NULL"
                Value = ""
            End If
            If Value.Length > MaxLength Then Value = Value.Substring(0, MaxLength)
            Return "'" & Value.Replace("'", "''") & "'"
        End Function

        ''' <summary>The time as a quoted literal in Format; Date.MinValue gives NULL when AllowNull.</summary>
        Public Shared Function AsValueString(ByVal Value As Date, ByVal Format As String, ByVal AllowNull As Boolean) As String
            If AllowNull AndAlso Value = Date.MinValue Then Return "NULL"
            Return "'" & Value.ToString(Format, CultureInfo.InvariantCulture) & "'"
        End Function

        Public Shared Function AsValueString(ByVal Value As Long) As String
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function AsValueString(ByVal Value As ULong) As String
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function AsValueString(ByVal Value As Boolean) As String
            Return If(Value, "1", "0")
        End Function

        ''' <summary>A text parameter of at most MaxLength characters; Nothing gives NULL when
        ''' AllowNull, else the empty string.</summary>
        Public Shared Function AsSqlParameter(ByVal Name As String, ByVal Value As String, ByVal MaxLength As Integer, ByVal AllowNull As Boolean) As SqlParameter
            Return New SqlParameter(Name, SqlDbType.NVarChar, MaxLength) With {.Value = TextValue(Value, MaxLength, AllowNull)}
        End Function

        ''' <summary>SQL Server has no unsigned 64-bit type, so the value goes as numeric(20).</summary>
        Public Shared Function AsSqlParameter(ByVal Name As String, ByVal Value As ULong) As SqlParameter
            Return New SqlParameter(Name, SqlDbType.Decimal) With {.Precision = 20, .Scale = 0, .Value = CDec(Value)}
        End Function

        Protected Shared Function TextValue(ByVal Value As String, ByVal MaxLength As Integer, ByVal AllowNull As Boolean) As Object
            If Value Is Nothing Then Return If(AllowNull, CObj(DBNull.Value), "")
            Return If(Value.Length > MaxLength, Value.Substring(0, MaxLength), Value)
        End Function
    End Class

End Namespace
