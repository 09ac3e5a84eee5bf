Imports System.Data.Common
Imports System.Data.SqlServerCe

Namespace Data

    ''' <summary>SqlConnectionManager over a SQL Server Compact database file.</summary>
    Public Class SqlCeConnectionManager
        Inherits SqlConnectionManager

        Protected Overrides Function NewConnection(ByVal ConnectionString As String, ByVal TimeoutSeconds As Integer) As DbConnection
            Return New SqlCeConnection(ConnectionString)
        End Function

        Public Shadows Function ExecuteQuery(ByVal Sql As String) As SqlCeDataReader
            Return DirectCast(NewCommand(Sql).ExecuteReader(), SqlCeDataReader)
        End Function

        ''' <summary>The first column of the first row of a SELECT COUNT(...) query.</summary>
        Public Function ExecuteCountQuery(ByVal Sql As String) As Integer
            Return ExecuteSingleIntegerQuery(Sql)
        End Function

        ''' <summary>The first column of the first row as an Integer, 0 when there is none or it is NULL.</summary>
        Public Function ExecuteSingleIntegerQuery(ByVal Sql As String) As Integer
            Using cmd = NewCommand(Sql)
                Return GetIntegerValue(cmd.ExecuteScalar(), 0)
            End Using
        End Function

        ''' <summary>The IDENTITY key of the last row inserted on this connection.</summary>
        Public Function GetLastIdentity() As Integer
            Return ExecuteSingleIntegerQuery("SELECT @@IDENTITY")
        End Function

        Public Shared Shadows Function AsSqlParameter(ByVal Name As String, ByVal Value As String, ByVal MaxLength As Integer, ByVal AllowNull As Boolean) As SqlCeParameter
            Return New SqlCeParameter(Name, TextValue(Value, MaxLength, AllowNull))
        End Function
    End Class

End Namespace
