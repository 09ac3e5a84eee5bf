Option Explicit On
Option Compare Binary
Option Infer Off
Imports System.Security.Cryptography
Imports RenleTro.Logger
Imports RenleTro.RFID.EPCglobal
Imports System.Data.Common
Imports RenleTro.Data


Partial Public Class PaintedItemLookup


#Region " PartS Coat Lookups "
    ''' <summary> Fetch the list of Painted Components based on the IS/XTPK rules </summary>
    Private Function GetPaintedItems2(ByVal dbc As IDbConnection, ByVal itemBase As String, ByRef results As List(Of PaintedItemRecord)) As Boolean

        ' If Open or CreateCommand throws, results stays Nothing. If reading fails part way,
        ' results holds the rows read so far and the function still returns False.
        results = Nothing
        Dim sql As String = My.Resources.GetListOfMasterItems_IS_XTPK

        ' if looking for a specific componentItemBase, append that to the Where clause
        If itemBase IsNot Nothing Then
            ' Doubling each single quote keeps an apostrophe in the item base from ending the
            ' SQL string literal. Nothing means no filter, but an empty string still adds a
            ' filter clause.
            sql &= String.Format(My.Resources.AppendComponentItemBaseToWhereClause, itemBase.Replace("'", "''"))
        End If

        ' The connection is closed only if this function opened it. A connection the caller
        ' passed in already open stays open for the caller's later use.
        Dim autoOpened As Boolean = False
        Dim dbcom As IDbCommand
        Dim dbdr As IDataReader = Nothing
        Dim record As PaintedItemRecord

        Try
            ' connect if necessary
            If dbc.State = ConnectionState.Closed Then
                dbc.Open()
                autoOpened = True
            End If

            ' set the return result
            results = New List(Of PaintedItemRecord)

            ' build the database command
            dbcom = dbc.CreateCommand()
            dbcom.CommandText = sql

            ' run the result
            dbdr = dbcom.ExecuteReader()
            ' A query with no rows still succeeds, giving an empty list and True. Only an
            ' exception gives False.
            While dbdr.Read()
                ' build a result record from the row in question

                record = New PaintedItemRecord
                record.ComponentItemBase = SqlConnectionManager.GetStringValue(dbdr(MI_ITEM_BASE), "", True)
                record.ComponentItemDescription = SqlConnectionManager.GetStringValue(dbdr(MI_ITEM_DESCRIPTION), "", True)
                record.ParentItemColor = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_COLOR), "", True)
                record.ParentItemBase = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_BASE), "", True)
                record.ParentItemDescription = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_TITLE), "", True)
                results.Add(record)
            End While

            ' success
            Return True

        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller only sees the False return.
            AppLogger.LogMsg(LogLevel.ERROR, "(PILDB0057) Exception caught: {0}", ex)
        Finally
            ' Finally runs on the Return True path as well, so the reader and a connection
            ' opened here are closed on success and on failure.
            If dbdr IsNot Nothing Then dbdr.Close()
            If autoOpened Then
                dbc.Close()
            End If
        End Try

        ' return failure
        Return False
    End Function

    ''' <summary>fetch the list of Painted Components based on the XC/XTPK rules</summary>
    Private Function GetFinishPaintedItems(ByVal dbc As IDbConnection, ByVal itemBase As String, ByRef results As List(Of FinishPaintedItemRecord)) As Boolean

        results = Nothing
        ' Same flow as GetPaintedItems2, but it uses the XC/XTPK query and also reads both
        ' process codes.
        Dim sql As String = My.Resources.GetListOfMasterItems_XC_XTPK

        ' if looking for a specific componentItemBase, append that to the Where clause
        If itemBase IsNot Nothing Then
            sql &= String.Format(My.Resources.AppendComponentItemBaseToWhereClause, itemBase.Replace("'", "''"))
        End If

        Dim autoOpened As Boolean = False
        Dim dbcom As IDbCommand
        Dim dbdr As IDataReader = Nothing
        Dim record As FinishPaintedItemRecord

        Try
            ' connect if necessary
            If dbc.State = ConnectionState.Closed Then
                dbc.Open()
                autoOpened = True
            End If

            ' set the return result
            results = New List(Of FinishPaintedItemRecord)

            ' build the database command
            dbcom = dbc.CreateCommand()
            dbcom.CommandText = sql

            ' run the result
            dbdr = dbcom.ExecuteReader()
            While dbdr.Read()
                ' build a result record from the row in question

                record = New FinishPaintedItemRecord
                record.ComponentItemBase = SqlConnectionManager.GetStringValue(dbdr(MI_ITEM_BASE), "", True)
                record.ComponentItemDescription = SqlConnectionManager.GetStringValue(dbdr(MI_ITEM_DESCRIPTION), "", True)
                ' A null process code becomes -1, the marker the filter below relies on, so
                ' the default here and the test below must stay in step.
                record.ComponentItemProcessCode = SqlConnectionManager.GetIntegerValue(dbdr(MI_PROCESS_CODE), -1)
                record.ParentItemColor = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_COLOR), "", True)
                record.ParentItemBase = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_BASE), "", True)
                record.ParentItemDescription = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_TITLE), "", True)
                record.ParentItemProcessCode = SqlConnectionManager.GetIntegerValue(dbdr(AI_PROCESS_CODE), -1)
                ' Rows are kept only when at least one of the two process codes is present; a
                ' row where both are null (read as -1) is dropped, and so is a row whose
                ' stored codes are both -1.
                If record.ComponentItemProcessCode <> -1 OrElse record.ParentItemProcessCode <> -1 Then
                    results.Add(record)
                End If
            End While

            ' success
            Return True

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERROR, "(PILDB0058) Exception caught: {0}", ex)
        Finally
            If dbdr IsNot Nothing Then dbdr.Close()
            If autoOpened Then
                dbc.Close()
            End If
        End Try

        ' return failure
        Return False
    End Function


    ''' <summary> Fetch a component/part name given a parent item code and color </summary>
    Private Function FindPaintedItem(ByVal dbc As IDbConnection, ByVal parentItemBase As String, ByVal parentItemColor As String, ByRef result As PaintedItemRecord) As Boolean

        result = Nothing
        ' Both values go through AsValueString, with 13 passed for the item base and 2 for the
        ' colour, before being formatted into the search text.
        Dim sql As String = String.Format(My.Resources.PartsSearch, SqlCeConnectionManager.AsValueString(parentItemBase, 13, False), SqlCeConnectionManager.AsValueString(parentItemColor, 2, False))

        Dim autoOpened As Boolean = False
        Dim dbcom As IDbCommand
        Dim dbdr As IDataReader = Nothing

        Try
            ' connect if necessary
            If dbc.State = ConnectionState.Closed Then
                dbc.Open()
                autoOpened = True
            End If

            ' build the database command
            dbcom = dbc.CreateCommand()
            dbcom.CommandText = sql

            ' run the result
            dbdr = dbcom.ExecuteReader()
            ' Only the first matching row is used. No match returns False with result left as
            ' Nothing, the same outcome as an error, so callers cannot tell the two apart from
            ' the return value.
            If dbdr.Read Then
                ' set the result with the data we found
                result = New PaintedItemRecord
                result.ComponentItemBase = SqlConnectionManager.GetStringValue(dbdr(MI_ITEM_BASE), "", True)
                result.ComponentItemDescription = SqlConnectionManager.GetStringValue(dbdr(MI_ITEM_DESCRIPTION), "", True)
                result.ParentItemColor = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_COLOR), "", True)
                result.ParentItemBase = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_BASE), "", True)
                result.ParentItemDescription = SqlConnectionManager.GetStringValue(dbdr(AI_ITEM_TITLE), "", True)
                ' success
                Return True
            End If

            ' deliberate drop-through to return False

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERROR, "(PILDB0057) Exception caught: {0}", ex)
        Finally
            If dbdr IsNot Nothing Then dbdr.Close()
            If autoOpened Then
                dbc.Close()
            End If
        End Try

        ' return failure
        Return False

    End Function


#End Region


    ' fetch the full list of master item records
    Private Function LoadAllMasterItems(ByVal dbc As IDbConnection, ByRef results As List(Of MasterItemRecord)) As Boolean
        results = New List(Of MasterItemRecord)
        ' The empty string fills the template placeholder with nothing, so the base query runs
        ' unchanged.
        Return RunMasterItemQuery(dbc, "", results)
    End Function

    ' fetch the first set of master item records
    Private Function LoadMasterItemsSetOne(ByVal dbc As IDbConnection, ByRef results As List(Of MasterItemRecord)) As Boolean
        results = New List(Of MasterItemRecord)
        Return RunMasterItemQuery(dbc, "", results)
    End Function

    ' fetch the second set of master item records
    Private Function LoadMasterItemsSetTwo(ByVal dbc As IDbConnection, ByRef results As List(Of MasterItemRecord)) As Boolean
        results = New List(Of MasterItemRecord)
        Return RunMasterItemQuery(dbc, "", results)
    End Function

    ' fetch the third set of master item records
    Private Function LoadMasterItemsSetThree(ByVal dbc As IDbConnection, ByRef results As List(Of MasterItemRecord)) As Boolean
        results = New List(Of MasterItemRecord)
        Return RunMasterItemQuery(dbc, "", results)
    End Function


    ' utility for fetching a list of master item records
    Private Function RunMasterItemQuery(ByVal dbc As IDbConnection, ByVal SQL As String, ByRef results As List(Of MasterItemRecord)) As Boolean
        ' default return result
        results = New List(Of MasterItemRecord)
        ' assume failure
        Dim success As Boolean = False

        ' The template's {0} is filled with the caller's SQL fragment below.
        Dim sqlTemplate As String = My.Resources.GetListOfMasterItemsFromDB
        ' set up command
        Dim autoOpened As Boolean = False
        Dim dbdr As IDataReader = Nothing
        Dim dbcom As IDbCommand

        Try
            ' connect if necessary
            If dbc.State = ConnectionState.Closed Then
                dbc.Open()
                autoOpened = True
            End If

            ' command text
            dbcom = dbc.CreateCommand
            ' The SQL argument is inserted into the template as raw text with no quoting or
            ' escaping, so callers must pass a fragment that is already valid to embed.
            dbcom.CommandText = String.Format(sqlTemplate, SQL)

            ' read into a record
            dbdr = dbcom.ExecuteReader
            While dbdr.Read
                ' A new record is created for each row so that list entries never share an
                ' instance.
                Dim result As New MasterItemRecord

                ' set the result with the data we just read
                result.TYPE = SqlConnectionManager.GetStringValue(dbdr(MI_TYPE), "", True)
                result.LocationID = SqlConnectionManager.GetStringValue(dbdr(MI_LOCATIONID), "", True)
                result.Code = SqlConnectionManager.GetStringValue(dbdr(MI_CODE), "", True)
                result.CodeData = SqlConnectionManager.GetStringValue(dbdr(MI_CODE_DATA), "", True)
                result.CodeData2 = SqlConnectionManager.GetStringValue(dbdr(MI_CODE_DATA2), "", True)

                results.Add(result)
            End While

            ' success
            success = True


        Catch ex As Exception
            ' log it
            AppLogger.LogMsg(LogLevel.ERROR, "(PILDB0060) Exception caught ({0}): {1}", SQL, ex)
        Finally
            If dbdr IsNot Nothing Then dbdr.Close()
            ' disconnect if we connected
            If autoOpened Then
                dbc.Close()
            End If
        End Try

        ' done
        Return success
    End Function

    ' utility for fetching a list of master item records, handling more than one data column
    Private Function FindMasterItems(ByVal dbc As IDbConnection, ByVal SQL As String, ByVal secondSQLValue As String, ByRef results As List(Of MasterItemRecord)) As Boolean
        ' default return result
        results = New List(Of MasterItemRecord)
        ' assume failure
        Dim success As Boolean = False

        ' set up command
        Dim sqlTemplate As String = My.Resources.FindMasterItemsQuery
        Dim autoOpened As Boolean = False
        Dim dbdr As IDataReader = Nothing
        Dim dbcom As IDbCommand

        Try
            ' connect if necessary
            If dbc.State = ConnectionState.Closed Then
                dbc.Open()
                autoOpened = True
            End If

            ' command text
            dbcom = dbc.CreateCommand
            ' Both values are placed into the template as raw text, the first as {0} and the
            ' second as {1}, so callers must supply text that is already valid SQL.
            dbcom.CommandText = String.Format(sqlTemplate, SQL, secondSQLValue)

            ' read into a record
            dbdr = dbcom.ExecuteReader
            While dbdr.Read
                Dim result As New MasterItemRecord

                ' set the result with the data we just read
                result.TYPE = SqlConnectionManager.GetStringValue(dbdr(MI_TYPE), "", True)
                result.LocationID = SqlConnectionManager.GetStringValue(dbdr(MI_LOCATIONID), "", True)
                result.Code = SqlConnectionManager.GetStringValue(dbdr(MI_CODE), "", True)
                result.CodeData = SqlConnectionManager.GetStringValue(dbdr(MI_CODE_DATA), "", True)
                result.CodeData2 = SqlConnectionManager.GetStringValue(dbdr(MI_CODE_DATA2), "", True)

                results.Add(result)
            End While

            ' success
            success = True

        Catch ex As Exception
            ' log it
            AppLogger.LogMsg(LogLevel.ERROR, "(PILDB0061) Exception caught ({0}, {1}): {2}", SQL, secondSQLValue, ex)
        Finally
            If dbdr IsNot Nothing Then dbdr.Close()
            ' disconnect if we connected
            If autoOpened Then
                dbc.Close()
            End If
        End Try

        ' done
        Return success
    End Function


    ''' <summary> Fetch a list of glaze colors and their record information ready for UI selection </summary>
    Private Function LoadGlazeItems(ByVal dbc As IDbConnection, ByVal glazeItemBase As String, ByRef results As List(Of GlazeItemRecord)) As Boolean
        ' default return result
        results = New List(Of GlazeItemRecord)

        ' assume failure
        Dim success As Boolean = False

        ' set up sql statement
        Dim sql As String = My.Resources.GetListOfGlazeItemsFromDB

        Dim autoOpened As Boolean = False
        Dim dbdr As IDataReader = Nothing
        Dim dbcom As IDbCommand

        Try
            ' connect if necessary
            If dbc.State = ConnectionState.Closed Then
                dbc.Open()
                autoOpened = True
            End If

            ' build the database command
            dbcom = dbc.CreateCommand
            dbcom.CommandText = sql

            ' parameter for this search
            dbcom.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ICH_ICITEM", glazeItemBase, 5, False))
            ' The item base is bound as a parameter rather than formatted into the text, so no
            ' quote escaping is needed. 5 is the size passed for it.
            dbdr = dbcom.ExecuteReader
            ' Each column is matched by name rather than position, so column order does not
            ' matter. Columns the query does not return leave their defaults, and unrecognised
            ' columns are ignored.
            While dbdr.Read
                ' create empty result
                Dim result As New GlazeItemRecord
                ' and a shortcut to the object
                With result
                    ' for each available field the query returned
                    For i As Integer = 0 To dbdr.FieldCount - 1
                        ' get the field name and act on the value in the logic below based on that field name
                        Dim key As String = dbdr.GetName(i)

                        ' check field name
                        Select Case key
                            ' match field name in sql response
                            Case MI_ITEM_BASE
                                ' set value in "result" record
                                .ComponentItemBase = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case MI_ITEM_DESCRIPTION
                                .ComponentItemDescription = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case AI_ITEM_COLOR
                                .ParentItemColor = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case AI_ITEM_BASE
                                .ParentItemBase = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case AI_ITEM_TITLE
                                .ParentItemDescription = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case MI_ITEM_LENGTH
                                ' A null length or width reads as 0, so 0 cannot be told apart
                                ' from a missing value.
                                .Length = SqlConnectionManager.GetDecimalValue(dbdr(i), 0)

                            Case MI_ITEM_WIDTH
                                .Width = SqlConnectionManager.GetDecimalValue(dbdr(i), 0)

                            Case IIChar.II_PRODLN
                                .Style = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case MIChar.MI_GRUP2_1
                                .ProductGroup = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case OTChar.OT_DETAIL_CHARACTERISTICS
                                .ModularDetailCharacteristics = SqlConnectionManager.GetStringValue(dbdr(i), "", True)

                            Case MI_PROCESS_CODE
                                ' A null process code becomes 255. The Byte conversion throws
                                ' for any value outside 0 to 255, which the Catch turns into a
                                ' failed load of the whole list.
                                .ProcessCode = CType(SqlConnectionManager.GetIntegerValue(dbdr(i), 255), Byte)

                        End Select
                    Next
                End With

                ' add result to list of results
                results.Add(result)
            End While

            ' This is reached only after every row has been read. An exception part way leaves
            ' success False, even though results may already hold some rows.
            success = True

        Catch ex As Exception
            ' log it
            AppLogger.LogMsg(LogLevel.ERROR, "(PILDB0062) Exception caught: {0}", ex)
        Finally
            If dbdr IsNot Nothing Then dbdr.Close()
            ' disconnect if we connected
            If autoOpened Then
                dbc.Close()
            End If
        End Try

        ' done
        Return success
    End Function

End Class
