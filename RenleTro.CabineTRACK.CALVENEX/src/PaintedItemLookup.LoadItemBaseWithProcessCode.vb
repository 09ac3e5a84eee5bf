' Looks up one item-base row for a given item base and copies its columns into a new
' RFIDItemBaseRecord, also returning a process code read from the ParentItemNR column. TryLoadItem
' builds the query text by formatting sqlLookForPaintedItemData with the item base. It opens the
' supplied connection only when it is closed, reads at most one row, and closes whatever it
' opened. Results come back through ByRef parameters, and the Boolean return tells whether a row
' was found and mapped.
#Region "Imports"

Imports RenleTro.Logger
Imports RenleTro.Data

#End Region

Partial Public Class PaintedItemLookup

#Region "Private Functions - Database"

    ''' <summary>
    ''' Callers should rely on the return value: True means a row was read and mapped; False covers
    ''' both no row and a logged exception. After an exception part way through the loop,
    ''' paintedItem can still hold a partly filled record.
    ''' </summary>
    Private Function TryLoadItem(ByVal sqlConnection As System.Data.IDbConnection, _
		ByVal itemBase As String, _
		ByRef paintedItem As RFIDItemBaseRecord, ByRef processCode As Byte) As Boolean

        ' Outputs are reset first, so a no-row result leaves processCode at 0 and paintedItem at
        ' Nothing.
        processCode = 0
        paintedItem = Nothing

		' The item base passes through AsValueString before being substituted into the
		' sqlLookForPaintedItemData text.
		Dim queryString As String = String.Format(sqlLookForPaintedItemData, SqlConnectionManager.AsValueString(itemBase, 13, False))
        ' openedHere lets Finally close only a connection this method opened, so a connection the
        ' caller passed in already open stays open for its later work.
        Dim openedHere As Boolean = False
        Dim sqlDataReader As IDataReader = Nothing

		Try
			' Only the Closed state triggers Open; a connection in any other state is used as it
			' is.
			If sqlConnection.State = ConnectionState.Closed Then
				sqlConnection.Open()
                openedHere = True
			End If

            Dim sqlCmd As IDbCommand = sqlConnection.CreateCommand
            sqlCmd.CommandText = queryString

            sqlDataReader = sqlCmd.ExecuteReader
            ' Only the first row is read, and any further rows in the result are ignored.
            If sqlDataReader.Read Then
                paintedItem = New RFIDItemBaseRecord

                ' Columns are matched by name rather than position, so their order in the query
                ' does not matter. Columns with other names are skipped, and a property whose
                ' column is absent keeps its default.
                For fieldN As Integer = 0 To sqlDataReader.FieldCount - 1
                    Select Case sqlDataReader.GetName(fieldN)
                        Case "ItemBase"
                            paintedItem.ItemBase = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "Description"
                            paintedItem.Description = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "Length"
                            ' Decimal columns use 0D as the default argument to GetDecimalValue,
                            ' as do the other size fields below.
                            paintedItem.Length = SqlConnectionManager.GetDecimalValue(sqlDataReader(fieldN), 0D)
                        Case "Width"
                            paintedItem.Width = SqlConnectionManager.GetDecimalValue(sqlDataReader(fieldN), 0D)
                        Case "Thickness"
                            paintedItem.Thickness = SqlConnectionManager.GetDecimalValue(sqlDataReader(fieldN), 0D)
                        Case "Species"
                            paintedItem.Species = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "SpeciesCharacteristic"
                            ' Unlike the other string columns, SpeciesCharacteristic passes
                            ' Nothing as its default instead of String.Empty.
                            paintedItem.SpeciesCharacteristic = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), Nothing, True)
                        Case "ExteriorColor"
                            paintedItem.ExteriorColor = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "FinishingCharacteristic"
                            paintedItem.FinishingCharacteristic = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "Style"
                            paintedItem.Style = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "InsertProfile"
                            paintedItem.InsertProfile = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "InsertCharacteristic"
                            paintedItem.InsertCharacteristic = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "InsertLength"
                            paintedItem.InsertLength = SqlConnectionManager.GetDecimalValue(sqlDataReader(fieldN), 0D)
                        Case "InsertWidth"
                            paintedItem.InsertWidth = SqlConnectionManager.GetDecimalValue(sqlDataReader(fieldN), 0D)
                        Case "InsertThickness"
                            paintedItem.InsertThickness = SqlConnectionManager.GetDecimalValue(sqlDataReader(fieldN), 0D)
                        Case "ProductGroup"
                            paintedItem.ProductGroup = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "SubType1"
                            paintedItem.SubType1 = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "PickLocation"
                            paintedItem.PickLocation = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "Department"
                            paintedItem.Department = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "ModularLength"
                            paintedItem.ModularLength = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "ModularWidth"
                            paintedItem.ModularWidth = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "ModularDetail"
                            paintedItem.ModularDetail = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "SpecialCharacteristics"
                            paintedItem.SpecialCharacteristics = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)

                        Case "InsertType"
                            paintedItem.InsertType = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "InsideProfileHZ"
                            paintedItem.InsideProfileHZ = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "InsideProfileVT"
                            paintedItem.InsideProfileVT = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "OutsideProfileHZ"
                            paintedItem.OutsideProfileHZ = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "OutSideProfileVT"
                            paintedItem.OutSideProfileVT = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "SubType2"
                            paintedItem.SubType2 = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)
                        Case "ModularDetailCharacteristics"
                            paintedItem.ModularDetailCharacteristics = SqlConnectionManager.GetStringValue(sqlDataReader(fieldN), String.Empty, True)

                        Case "ParentItemNR"
                            ' The ParentItemNR value goes through GetIntegerValue with a default
                            ' of 255 and is then narrowed by CByte, which throws OverflowException
                            ' for values outside 0 to 255. For example, 300 is caught below,
                            ' logged, and yields False. If the column is absent, processCode stays
                            ' 0.
                            processCode = CByte(SqlConnectionManager.GetIntegerValue(sqlDataReader(fieldN), 255))

                    End Select
                Next

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any failure, whether in opening, executing or converting, is logged together with
            ' the exception, and control falls through to the final Return False.
            AppLogger.LogMsg(LogLevel.ERROR, "Exception looking for painted Item data - {0}", ex)
        Finally
            ' The Finally block also runs after the Return statements inside Try, so the
            ' reader and a connection opened here are closed on every path.
            If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
            If openedHere Then
				sqlConnection.Close()
            End If
        End Try


        ' This line is reached only after the Catch block, since both branches inside Try return
        ' directly.
        Return False
    End Function

#End Region

End Class
