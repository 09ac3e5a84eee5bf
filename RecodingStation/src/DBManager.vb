' Loads a tag's observation history from SQL Server into a list of TagObservation objects, either
' every observation or only those of one type. Both queries first make sure the inherited
' connection is open, retrying OpenDatabase with the stored connection string, and return False if
' it stays closed. The typed query then calls a stored procedure on a separate connection built
' from the configured catalog, while the untyped one sends command text through the inherited
' connection. Each returns True only after every row has been mapped.
Imports System.Data.SqlClient
Imports RenleTro
Imports RenleTro.Logger
Imports RenleTro.Data
Imports RenleTro.CabineTRACK
Imports RenleTro.CabineTRACK.CALVENEX

Public Class DBManager
    Inherits SqlConnectionManager

    ''' <summary>
    ''' Used by OpenDatabase whenever the inherited connection is found closed, so changing it only
    ''' affects later reopen attempts.
    ''' </summary>
    Protected mConnectionString As String
    Protected mDBMgrWasOpen As Boolean = False

    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        mConnectionString = ConnectionString
    End Sub

    Public Property ConnectionString() As String
        Get
            Return mConnectionString
        End Get
        Set(ByVal value As String)
            mConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only if the connection's state is Open after opening it; on an exception it
    ''' returns False, copies the message into s and logs a critical error. On success the
    ''' connection is left open for the caller to close, as the Using block below does.
    ''' </summary>
    Friend Shared Function TestSqlClientConnection(ByVal e As SqlClient.SqlConnection, _
                                            Optional ByRef s As String = "") As Boolean
        Dim bValue As Boolean = False
        Try
            e.Open()
            bValue = (e.State = ConnectionState.Open)


        Catch mEx As Exception
            bValue = False
            s = mEx.Message
            AppLogger.LogMsg(LogLevel.CriticalError, _
                             "Unable to Open SQL Server Connection" & _
                             vbCrLf & "Exception: {0}", mEx.Message)
        End Try

        Return bValue
    End Function

    '    function to retrieve a tag's history via an observation type.
    Public Function GetTagHistoryByObservationType(ByVal TagUniqueId As ULong, _
                                                   ByVal ObsType As CabineTRACK.CALVENEX.TagObservation.ObservationType, _
                                                   ByRef TagHistory As List(Of TagObservation)) As Boolean
        ' Reset first so that callers see Nothing whenever the method fails before a reader is
        ' obtained.
        TagHistory = Nothing
        If Not IsOpen Then OpenDatabase(mConnectionString, 5)

        If Not IsOpen Then
            Return False
        End If

        ' The query runs on this separate connection, not the inherited one checked above, so both
        ' must open for the call to succeed.
        Using mCabineTRACKSQLConn As New SqlConnection(Globals.GetSQLConnectionString(App.Configuration.SQLCabineTRACKInitialCatalog))
            If TestSqlClientConnection(mCabineTRACKSQLConn) Then

                Try
                    Using mCmd = mCabineTRACKSQLConn.CreateCommand
                        mCmd.CommandText = "SP_CALVENEX_GetTagHistoryByObservationType"
                        mCmd.CommandType = CommandType.StoredProcedure

                        mCmd.Parameters.Add(AsSqlParameter("@TagUniqueId", TagUniqueId))
                        mCmd.Parameters.Add(AsSqlParameter("@ObservationType", CabineTRACK.CALVENEX.TagObservation.ObservationTypeToString(ObsType), 6, False))

                        Using mSQLData = mCmd.ExecuteReader

                            ' Created only once the reader exists, so an exception while reading
                            ' leaves a partly filled list even though False is returned.
                            TagHistory = New List(Of TagObservation)

                            While mSQLData.Read
                                Dim obs As New TagObservation
                                obs.Timestamp = GetDateValue(mSQLData("Timestamp"), Date.MinValue)
                                obs.EPCData = GetStringValue(mSQLData("EPCData"), "", True)
                                ' AreaName fills StationName here, and further down
                                ' RecodeDeterminesScrapStatus fills ProviderBasedScrap.
                                obs.StationName = GetStringValue(mSQLData("AreaName"), "", True)
                                obs.ReaderId = GetIntegerValue(mSQLData("ReaderId"), 0)
                                obs.Antenna = GetIntegerValue(mSQLData("Antenna"), 0)
                                obs.SetObsType(GetStringValue(mSQLData("ObservationType"), String.Empty, True))
                                ' Location, UserId and LocationCode default to Nothing when null,
                                ' unlike the other text columns, which default to an empty string.
                                obs.Location = GetStringValue(mSQLData("Location"), Nothing, True)
                                obs.UserId = GetStringValue(mSQLData("UserId"), Nothing, True)
                                obs.LocationCode = GetStringValue(mSQLData("LocationCode"), Nothing, True)
                                obs.DefectCode = GetStringValue(mSQLData("DefectCode"), "", True)
                                obs.Comment = GetStringValue(mSQLData("Comment"), "", True)
                                obs.ProviderBasedScrap = GetBooleanValue(mSQLData("RecodeDeterminesScrapStatus"), False)
                                obs.GroupId = GetStringValue(mSqlData("GroupId"), "", True)
                                TagHistory.Add(obs)
                            End While
                            ' Returning here still disposes the reader, command and connection.
                            Return True
                        End Using
                    End Using
                Catch ex As Exception
                    ' The exception is logged and swallowed, so control falls through to Return
                    ' False.
                    AppLogger.LogMsg(LogLevel.ErrorWarning, "GetTagHistoryByObservationType: Exception: {0}", ex)
                End Try

            End If
        End Using
        Return False
    End Function
    Public Function GetTagHistory(ByVal TagUniqueId As ULong, _
                                  ByRef TagHistory As List(Of TagObservation)) As Boolean
        TagHistory = Nothing

        If Not IsOpen Then OpenDatabase(mConnectionString, 5)

        If Not IsOpen Then
            Return False
        End If

        Dim mSql As String
        ' The tag id is written into the command text by AsValueString, and ExecuteQuery runs that
        ' text on the inherited connection.
        mSql = String.Format("SP_CALVENEX_GetTagHistory {0}", _
                             AsValueString(TagUniqueId))



        ' SP_CALVENEX_GetTagHistory

        Dim mData As SqlDataReader = Nothing

        Try

            mData = ExecuteQuery(mSql)

            TagHistory = New List(Of TagObservation)

            ' Same column mapping and null defaults as in GetTagHistoryByObservationType.
            While mData.Read
                Dim obs As New TagObservation
                obs.Timestamp = GetDateValue(mData("Timestamp"), Date.MinValue)
                obs.EPCData = GetStringValue(mData("EPCData"), "", True)
                obs.StationName = GetStringValue(mData("AreaName"), "", True)
                obs.ReaderId = GetIntegerValue(mData("ReaderId"), 0)
                obs.Antenna = GetIntegerValue(mData("Antenna"), 0)
                obs.SetObsType(GetStringValue(mData("ObservationType"), String.Empty, True))
                obs.Location = GetStringValue(mData("Location"), Nothing, True)
                obs.UserId = GetStringValue(mData("UserId"), Nothing, True)
                obs.LocationCode = GetStringValue(mData("LocationCode"), Nothing, True)
                obs.DefectCode = GetStringValue(mData("DefectCode"), "", True)
                obs.Comment = GetStringValue(mData("Comment"), "", True)
                obs.ProviderBasedScrap = GetBooleanValue(mData("RecodeDeterminesScrapStatus"), False)
                obs.GroupId = GetStringValue(mdata("GroupId"), "", True)
                TagHistory.Add(obs)
            End While
            Return True

        Catch mExAsGetCountsInContainer As Exception
            AppLogger.LogMsg(LogLevel.ErrorWarning, "GetTagHistory: Exception: {0}", mExAsGetCountsInContainer)
        Finally
            ' Runs after Return True as well as after a failure; mData stays Nothing if
            ' ExecuteQuery throws.
            If Not mData Is Nothing Then
                mData.Close()
            End If

        End Try

        Return False

    End Function
End Class
