' Looks up one item base in the database and copies the first matching row into an
' RFIDItemBaseRecord, reporting success as a Boolean instead of throwing. The SQL text comes from
' a resource format string filled with the quote-escaped item base. The connection is opened only
' when it arrives closed, and only then closed again, so callers may pass either an open or a
' closed connection. Columns are matched by name, so the query may return them in any order or
' omit some.
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.Data
Imports RenleTro.Logger
Partial Public Class PaintedItemLookup
    ''' <summary>
    ''' Returns True only when the query yields at least one row and mapping finishes without an
    ''' exception. If no row is found, fillItem stays Nothing. If an exception occurs after the row
    ''' is read, fillItem may hold a partly filled record while the result is False.
    ''' </summary>
    Private Function TryLoadItem(ByVal dbConn As IDbConnection, ByVal itemBase As String, ByRef fillItem As RFIDItemBaseRecord) As Boolean
        ' Clearing the ByRef output first means a caller never sees a record left over from an
        ' earlier call when no row is found or the query fails.
        fillItem = Nothing
        Dim result As Boolean
        ' A Nothing item base becomes an empty string, and each single quote is doubled so the
        ' value can sit inside an SQL string literal; for example, O'Neil becomes O''Neil.
        Dim selectText As String = String.Format(My.Resources.GetDetailedRFIDItemInfo, If(itemBase, "").Replace("'", "''"))
        ' This flag records that the connection was opened here, so the Finally block closes only
        ' that connection and leaves a caller's already-open connection open.
        Dim openedHere As Boolean = False
        Dim itemReader As IDataReader = Nothing
        Try
            ' Only the Closed state triggers Open; any other state is used as it is.
            If dbConn.State = ConnectionState.Closed Then
                dbConn.Open()
                openedHere = True
            End If
            Dim selectCommand As IDbCommand = dbConn.CreateCommand()
            selectCommand.CommandText = selectText
            itemReader = selectCommand.ExecuteReader
            ' Only the first row is read, so any further matches are ignored.
            If itemReader.Read() Then
                fillItem = New RFIDItemBaseRecord
                ' Mapping by column name keeps the result independent of column order. Unknown
                ' columns fall through the Select Case, and absent columns leave their properties
                ' at the record's defaults.
                For x As Integer = 0 To itemReader.FieldCount - 1
                    Select Case itemReader.GetName(x)
                        Case "ItemBase"
                            fillItem.ItemBase = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "Description"
                            fillItem.Description = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "Length"
                            ' The numeric size columns pass Decimal.Zero to the helper as their
                            ' default, and the text columns pass an empty string.
                            fillItem.Length = SqlConnectionManager.GetDecimalValue(itemReader.Item(x), Decimal.Zero)
                        Case "Width"
                            fillItem.Width = SqlConnectionManager.GetDecimalValue(itemReader.Item(x), Decimal.Zero)
                        Case "Thickness"
                            fillItem.Thickness = SqlConnectionManager.GetDecimalValue(itemReader.Item(x), Decimal.Zero)
                        Case "Species"
                            fillItem.Species = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "SpeciesCharacteristic"
                            ' Unlike the other text fields, this one passes Nothing as its
                            ' default, so consumers of SpeciesCharacteristic must allow for
                            ' Nothing.
                            fillItem.SpeciesCharacteristic = SqlConnectionManager.GetStringValue(itemReader.Item(x), Nothing, True)
                        Case "ExteriorColor"
                            fillItem.ExteriorColor = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "FinishingCharacteristic"
                            fillItem.FinishingCharacteristic = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "Style"
                            fillItem.Style = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "InsertProfile"
                            fillItem.InsertProfile = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "InsertCharacteristic"
                            fillItem.InsertCharacteristic = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "InsertLength"
                            fillItem.InsertLength = SqlConnectionManager.GetDecimalValue(itemReader.Item(x), Decimal.Zero)
                        Case "InsertWidth"
                            fillItem.InsertWidth = SqlConnectionManager.GetDecimalValue(itemReader.Item(x), Decimal.Zero)
                        Case "InsertThickness"
                            fillItem.InsertThickness = SqlConnectionManager.GetDecimalValue(itemReader.Item(x), Decimal.Zero)
                        Case "ProductGroup"
                            fillItem.ProductGroup = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "SubType1"
                            fillItem.SubType1 = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "PickLocation"
                            fillItem.PickLocation = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "Department"
                            fillItem.Department = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "ModularLength"
                            fillItem.ModularLength = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "ModularWidth"
                            fillItem.ModularWidth = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "ModularDetail"
                            fillItem.ModularDetail = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "SpecialCharacteristics"
                            fillItem.SpecialCharacteristics = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "InsertType"
                            fillItem.InsertType = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "InsideProfileHZ"
                            fillItem.InsideProfileHZ = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "InsideProfileVT"
                            fillItem.InsideProfileVT = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "OutsideProfileHZ"
                            fillItem.OutsideProfileHZ = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "OutSideProfileVT"
                            fillItem.OutSideProfileVT = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "SubType2"
                            fillItem.SubType2 = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                        Case "ModularDetailCharacteristics"
                            fillItem.ModularDetailCharacteristics = SqlConnectionManager.GetStringValue(itemReader.Item(x), "", True)
                    End Select
                Next
                result = True
            Else
                result = False
            End If
        Catch ex As Exception
            ' The exception is logged at Debug level and swallowed, so the caller learns of a
            ' failure only through the False result.
            AppLogger.LogMsg(LogLevel.Debug, "FillFromDBTable Error: {0}", ex)
            result = False
        Finally
            ' The reader is closed before the connection, and the connection is closed only when
            ' openedHere is set. This runs on success, on no match and after a caught exception.
            If itemReader IsNot Nothing Then itemReader.Close()
            If openedHere Then dbConn.Close()
        End Try
        Return result
    End Function
End Class
