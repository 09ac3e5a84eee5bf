' Reads all item base rows from the database into a list of RFIDItemBaseRecord objects, one object
' per row. The partial class's connection may arrive open or closed. This method opens it only
' when needed and closes only what it opened. Each row's columns are copied into record properties
' by column name, and each value passes through SqlConnectionManager with a fallback value.
' Failures are logged and reported through the Boolean result instead of being thrown.
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports RenleTro.CT.WebService.WSPaintedItem
Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.RFID.EPCParser

Partial Public Class PaintedItemLookup

#Region " Private Methods "

    ''' <summary>
    ''' Loads every item base record returned by RFIDItemBaseSelect. Returns True with the full list, or
    ''' False after logging the exception. On False, bds is Nothing if the failure came before the
    ''' list was created, or else holds the rows read so far.
    ''' </summary>
    Private Function TryLoadItemRecords( _
        cn As IDbConnection, _
        ByRef bds As List(Of RFIDItemBaseRecord) _
        ) As Boolean

        ' Cleared first so that a failure while opening the connection leaves the caller with
        ' Nothing, which is how the summary's two failure cases are told apart.
        bds = Nothing

        Dim sql As String = RFIDItemBaseSelect
        ' Records ownership: only a connection this method opened is closed in Finally, and one
        ' passed in already open stays open for the caller.
        Dim blnClose As Boolean = False
        Dim rdr As IDataReader = Nothing

        Try

            ' Only the Closed state triggers Open; any other state is used as passed and handed
            ' back unchanged.
            If cn.State = ConnectionState.Closed Then
                cn.Open()
                blnClose = True
            End If

            ' The list is created only after the connection is usable, so a Nothing result on
            ' failure means nothing was read.
            bds = New List(Of RFIDItemBaseRecord)

            Dim cmd As IDbCommand = cn.CreateCommand()
            cmd.CommandText = sql

            rdr = cmd.ExecuteReader()
            While rdr.Read()
                Dim bd As New RFIDItemBaseRecord()
                ' Columns are matched by name, not position, so the select's column order does not
                ' matter. A column with no Case is ignored, and a property whose column is absent
                ' keeps whatever RFIDItemBaseRecord sets on construction.
                For i As Integer = 0 To rdr.FieldCount - 1
                    Select Case rdr.GetName(i)
                        Case "ItemBase"
                            ' Text columns pass "" as the fallback value and decimal columns pass
                            ' 0.
                            bd.ItemBase = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "Description"
                            bd.Description = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "Length"
                            bd.Length = SqlConnectionManager.GetDecimalValue(rdr(i), 0)
                        Case "Width"
                            bd.Width = SqlConnectionManager.GetDecimalValue(rdr(i), 0)
                        Case "Thickness"
                            bd.Thickness = SqlConnectionManager.GetDecimalValue(rdr(i), 0)
                        Case "Species"
                            bd.Species = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "SpeciesCharacteristic"
                            ' SpeciesCharacteristic alone passes Nothing as its fallback, so code
                            ' reading it must allow Nothing where the other text fields would hold
                            ' "".
                            bd.SpeciesCharacteristic = SqlConnectionManager.GetStringValue(rdr(i), Nothing, True)
                        Case "ExteriorColor"
                            bd.ExteriorColor = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "FinishingCharacteristic"
                            bd.FinishingCharacteristic = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "Style"
                            bd.Style = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "InsertProfile"
                            bd.InsertProfile = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "InsertCharacteristic"
                            bd.InsertCharacteristic = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "InsertLength"
                            bd.InsertLength = SqlConnectionManager.GetDecimalValue(rdr(i), 0)
                        Case "InsertWidth"
                            bd.InsertWidth = SqlConnectionManager.GetDecimalValue(rdr(i), 0)
                        Case "InsertThickness"
                            bd.InsertThickness = SqlConnectionManager.GetDecimalValue(rdr(i), 0)
                        Case "ProductGroup"
                            bd.ProductGroup = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "SubType1"
                            bd.SubType1 = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "PickLocation"
                            bd.PickLocation = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "Department"
                            bd.Department = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "ModularLength"
                            bd.ModularLength = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "ModularWidth"
                            bd.ModularWidth = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "ModularDetail"
                            bd.ModularDetail = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "SpecialCharacteristics"
                            bd.SpecialCharacteristics = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "InsertType"
                            bd.InsertType = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "InsideProfileHZ"
                            bd.InsideProfileHZ = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "InsideProfileVT"
                            bd.InsideProfileVT = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "OutsideProfileHZ"
                            bd.OutsideProfileHZ = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        ' This Case label is spelled "OutSideProfileVT", unlike OutsideProfileHZ,
                        ' and it is compared with the name the reader reports for the column.
                        Case "OutSideProfileVT"
                            bd.OutSideProfileVT = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "SubType2"
                            bd.SubType2 = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                        Case "ModularDetailCharacteristics"
                            bd.ModularDetailCharacteristics = SqlConnectionManager.GetStringValue(rdr(i), "", True)
                    End Select
                Next
                ' A row is added only after all its columns are converted, so if a later row
                ' fails, bds holds only complete records.
                bds.Add(bd)

            End While

            ' The Finally block still runs after this return, so the reader and a connection
            ' opened here are closed on success too.
            Return True

        Catch ex As Exception
            ' Any exception from opening, executing or converting is caught and logged at Debug
            ' level rather than rethrown, so callers see only the False result.
            AppLogger.LogMsg(LogLevel.Debug, "FillBaseItemData Exception: {0}", ex)

        Finally
            ' rdr is still Nothing when the failure came before ExecuteReader returned, hence the
            ' check.
            If rdr IsNot Nothing Then rdr.Close()
            If blnClose Then
                cn.Close()
            End If
        End Try
        ' Reached only after the Catch block; the success path returns from inside the Try.
        Return False
    End Function

#End Region

End Class
