Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.Logger.AppLogger

Partial Public Class PaintedItemLookup
#Region "Painted Item"

    ''' <summary>
    ''' Loads the record underneath the provided rfid from the database.
    ''' </summary>
    ''' <param name="s">A SQL connection.</param>
    ''' <param name="rfid">The rfid at which to load.</param>
    ''' <param name="rec">A found RFIDItemBaseRecord at the given rfid.</param>
    ''' <param name="status">The status of the record.</param>
    ''' <param name="conversion_factor">The conversion factor of the record.</param>
    ''' <returns>True if the load was successful.</returns>
    Private Function LoadRfidItem(ByVal s As System.Data.IDbConnection, ByVal rfid As String, ByRef rec As RFIDItemBaseRecord, ByRef status As Byte, ByRef conversion_factor As Decimal) As Boolean
        ' Status is cleared first, so a missing row or a failed load leaves the caller with 0
        ' unless a row supplies a value.
        status = 0

        'Setup our query.
        rec = Nothing
        ' Only rfid_tag, item_base, status and conversion_factor are selected, and the loop below
        ' matches by column name. So only ItemBase, status and conversion_factor are filled, and
        ' any other property needs its column added here.
        Dim q As String = String.Format("SELECT rfid_tag, item_base, status, conversion_factor FROM tbl_rfid_item_base WHERE rfid_tag = {0}", _
                                        SqlConnectionManager.AsValueString(rfid, 13, False))

        ' This tracks whether this call opened the connection, so that Finally closes only a
        ' connection it opened itself. A connection the caller passed in already open is left
        ' open.
        Dim opened As Boolean = False
        Dim reader As System.Data.IDataReader = Nothing
        Try
            'Open our connection if it hasn't been opened already.
            If s.State = ConnectionState.Closed Then
                s.Open()
                opened = True
            End If

            'Setup our command.
            Dim cmd As System.Data.IDbCommand = s.CreateCommand()
            cmd.CommandText = q

            'Read the record.
            reader = cmd.ExecuteReader()
            ' Only the first matching row is read, and any further rows for the same tag are
            ' ignored.
            If reader.Read Then
                ' The record exists before its fields are read. If an exception occurs inside the
                ' loop, rec stays non-Nothing and partly filled while the function returns False.
                rec = New RFIDItemBaseRecord()
                'Load all the information from fields into the base record.
                For i As Integer = 0 To reader.FieldCount - 1
                    Select Case reader.GetName(i)
                        Case "item_base"
                            rec.ItemBase = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "description"
                            rec.Description = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "length"
                            rec.Length = SqlConnectionManager.GetDecimalValue(reader(i), 0)
                        Case "width"
                            rec.Width = SqlConnectionManager.GetDecimalValue(reader(i), 0)
                        Case "thickness"
                            rec.Thickness = SqlConnectionManager.GetDecimalValue(reader(i), 0)
                        Case "species"
                            rec.Species = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "species_characteristic"
                            rec.SpeciesCharacteristic = SqlConnectionManager.GetStringValue(reader(i), Nothing, True)
                        Case "Exterior_Color"
                            rec.ExteriorColor = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "finishing_characteristic"
                            rec.FinishingCharacteristic = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "style"
                            rec.Style = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "insert_profile"
                            rec.InsertProfile = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "insert_characteristic"
                            rec.InsertCharacteristic = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "insert_length"
                            rec.InsertLength = SqlConnectionManager.GetDecimalValue(reader(i), 0)
                        Case "insert_width"
                            rec.InsertWidth = SqlConnectionManager.GetDecimalValue(reader(i), 0)
                        Case "insert_thickness"
                            rec.InsertThickness = SqlConnectionManager.GetDecimalValue(reader(i), 0)
                        Case "product_group"
                            rec.ProductGroup = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "sub_type1"
                            rec.SubType1 = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "pick_location"
                            rec.PickLocation = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "department"
                            rec.Department = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "modular_length"
                            rec.ModularLength = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "modular_width"
                            rec.ModularWidth = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "modular_detail"
                            rec.ModularDetail = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "special_characteristics"
                            rec.SpecialCharacteristics = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "insert_type"
                            rec.InsertType = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "inside_profile_hz"
                            rec.InsideProfileHZ = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "inside_profile_vt"
                            rec.InsideProfileVT = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "outside_profile_hz"
                            rec.OutsideProfileHZ = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "outside_profile_vt"
                            rec.OutSideProfileVT = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "sub_type2"
                            rec.SubType2 = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "modular_detail_characteristics"
                            rec.ModularDetailCharacteristics = SqlConnectionManager.GetStringValue(reader(i), "", True)
                        Case "status"
                            ' The fallback passed here is 255, while LoadItemStatus passes 0
                            ' for the same column. Keep this in mind when comparing statuses from
                            ' the two methods.
                            status = SqlConnectionManager.GetIntegerValue(reader(i), 255)
                        Case "conversion_factor"
                            conversion_factor = SqlConnectionManager.GetDecimalValue(reader(i), 0)
                    End Select
                Next

                ' Returning inside Try still runs Finally, so the connection is closed before the
                ' caller sees True.
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, and control falls through to Return False.
            LogMsg(LogLevel.Error, "An exception occured while loading properties from the database. {0}", ex)
        Finally
            If reader IsNot Nothing Then reader.Close()
            'If we opened the connection then close it.
            If opened = True Then
                s.Close()
            End If
        End Try
        ' This is reached only after a caught exception, because both branches of the read return
        ' directly.
        Return False
    End Function


    ''' <summary>
    ''' This reads only the status for the tag. It returns True when a row exists and False for no
    ''' row or an error, with status left at 0 in both of those cases.
    ''' </summary>
    Private Function LoadItemStatus(ByVal s As System.Data.IDbConnection, ByVal rfid As String, ByRef status As Byte) As Boolean
        status = 0

        'Setup our query.

        Dim q As String = String.Format("SELECT status FROM tbl_rfid_item_base WHERE rfid_tag = {0}", _
                                        SqlConnectionManager.AsValueString(rfid, 13, False))

        Dim opened As Boolean = False
        Dim reader As System.Data.IDataReader = Nothing
        Try
            'Open our connection if it hasn't been opened already.
            If s.State = ConnectionState.Closed Then
                s.Open()
                opened = True
            End If

            'Setup our command.
            Dim cmd As System.Data.IDbCommand = s.CreateCommand()
            cmd.CommandText = q

            'Read the record.
            reader = cmd.ExecuteReader()
            If reader.Read Then
                ' The column is looked up by name rather than by position.
                status = SqlConnectionManager.GetIntegerValue(reader("status"), 0)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LogMsg(LogLevel.Error, "An exception occured while loading properties from the database. {0}", ex)
        Finally
            If reader IsNot Nothing Then reader.Close()
            'If we opened the connection then close it.
            If opened = True Then
                s.Close()
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Loads the painted item for the given component and parent item base from the database.
    ''' </summary>
    ''' <param name="s">A SQL connection.</param>
    ''' <param name="component_item_base">The component item base.</param>
    ''' <param name="parent_item_base">The parent item base.</param>
    ''' <param name="rec">A PaintedItemRecord for the given item bases.</param>
    ''' <returns>True if the load was successful.</returns>
    Private Function LoadPaintedItemByParent(ByVal s As System.Data.IDbConnection, ByVal component_item_base As String, ByVal parent_item_base As String, ByRef rec As PaintedItemRecord) As Boolean

        'Setup our query.
        rec = Nothing
        ' Both item bases must match. If several rows share the pair, only the first one returned
        ' is used.
        Dim q As String = String.Format("SELECT component_item_base, component_item_description, parent_item_color, parent_item_base, parent_item_description FROM tbl_painted_item_lookup WHERE component_item_base = {0} AND parent_item_base = {1}", _
                                        SqlConnectionManager.AsValueString(component_item_base, 13, False), _
                                         SqlConnectionManager.AsValueString(parent_item_base, 13, False))

        Dim opened As Boolean = False
        Dim reader As System.Data.IDataReader = Nothing
        Try
            'Open our connection if it hasn't been opened already.
            If s.State = ConnectionState.Closed Then
                s.Open()
                opened = True
            End If

            'Setup our command.
            Dim cmd As System.Data.IDbCommand = s.CreateCommand()
            cmd.CommandText = q

            'Read the record.
            reader = cmd.ExecuteReader()
            ' If no row matches, rec stays Nothing and the function returns False.
            If reader.Read Then
                rec = New PaintedItemRecord()
                rec.ComponentItemBase = SqlConnectionManager.GetStringValue(reader("component_item_base"), "", True)
                rec.ComponentItemDescription = SqlConnectionManager.GetStringValue(reader("component_item_description"), "", True)
                rec.ParentItemColor = SqlConnectionManager.GetStringValue(reader("parent_item_color"), "", True)
                rec.ParentItemBase = SqlConnectionManager.GetStringValue(reader("parent_item_base"), "", True)
                rec.ParentItemDescription = SqlConnectionManager.GetStringValue(reader("parent_item_description"), "", True)

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LogMsg(LogLevel.Error, "An exception occured while loading properties from the database. {0}", ex)
        Finally
            If reader IsNot Nothing Then reader.Close()
            'If we opened the connection then close it.
            If opened = True Then
                s.Close()
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Loads the painted item at the given rfid from the database.
    ''' </summary>
    ''' <param name="s">A SQL connection.</param>
    ''' <param name="rfid">The rfid from which to load.</param>
    ''' <param name="rec">A PaintedItemRecord at the given rfid.</param>
    ''' <returns>True if the load was successful.</returns>
    Private Function LoadPaintedItem(ByVal s As System.Data.IDbConnection, ByVal rfid As String, ByRef rec As PaintedItemRecord) As Boolean

        'Setup our query.
        rec = Nothing
        ' Unlike the lookups above, the tag is passed as a parameter rather than formatted into
        ' the query text.
        Dim q As String = "SELECT component_item_base, component_item_description, parent_item_color, parent_item_base, parent_item_description FROM tbl_painted_item_lookup WHERE rfid_tag = @rfid"

        Dim opened As Boolean = False
        Dim reader As System.Data.IDataReader = Nothing
        Try
            'Open our connection if it hasn't been opened already.
            If s.State = ConnectionState.Closed Then
                s.Open()
                opened = True
            End If

            'Setup our command.
            Dim cmd As System.Data.IDbCommand = s.CreateCommand()
            cmd.CommandText = q
            Dim p As System.Data.IDbDataParameter = cmd.CreateParameter()
            p.ParameterName = "@rfid"
            p.DbType = System.Data.DbType.String
            ' A Nothing rfid is sent as DBNull. In SQL, rfid_tag = NULL matches no row, so the
            ' call returns False with rec left as Nothing.
            p.Value = If(rfid Is Nothing, CObj(System.DBNull.Value), CObj(rfid))
            cmd.Parameters.Add(p)

            'Read the record.
            reader = cmd.ExecuteReader()
            If reader.Read Then
                ' As with the lookup by item bases, only the first matching row is loaded.
                rec = New PaintedItemRecord()
                rec.ComponentItemBase = SqlConnectionManager.GetStringValue(reader("component_item_base"), "", True)
                rec.ComponentItemDescription = SqlConnectionManager.GetStringValue(reader("component_item_description"), "", True)
                rec.ParentItemColor = SqlConnectionManager.GetStringValue(reader("parent_item_color"), "", True)
                rec.ParentItemBase = SqlConnectionManager.GetStringValue(reader("parent_item_base"), "", True)
                rec.ParentItemDescription = SqlConnectionManager.GetStringValue(reader("parent_item_description"), "", True)

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LogMsg(LogLevel.Error, "An exception occured while loading properties from the database. {0}", ex)
        Finally
            If reader IsNot Nothing Then reader.Close()
            'If we opened the connection then close it.
            If opened = True Then
                s.Close()
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Loads all the available painted item colors from the database.
    ''' </summary>
    ''' <param name="s">A SQL connection.</param>
    ''' <param name="col">The collection to load.</param>
    ''' <returns>True on success.</returns>
    Private Function LoadParentItemColors(ByVal s As System.Data.IDbConnection, ByRef col As Generic.List(Of String)) As Boolean

        'Setup our return value.
        col = Nothing

        ' The same ownership rule applies here: only a connection opened by this call is closed.
        Dim opened As Boolean = False
        Dim reader As System.Data.IDataReader = Nothing
        Try
            'Open our connection if it hasn't been opened already.
            If s.State = ConnectionState.Closed Then
                s.Open()
                opened = True
            End If

            'Define our collection.
            col = New Generic.List(Of String)

            'Setup our command.
            Dim cmd As System.Data.IDbCommand = s.CreateCommand()
            ' GROUP BY yields one row per distinct colour, and all NULL colours fall into a single
            ' group. Without ORDER BY, the order of the list is not guaranteed.
            cmd.CommandText = "SELECT parent_item_color FROM [tbl_painted_item_lookup] GROUP by parent_item_color"

            'Loop through and load our collection.
            reader = cmd.ExecuteReader()
            ' Each distinct colour is added once, in the order the reader returns it.
            While reader.Read
                col.Add(SqlConnectionManager.GetStringValue(reader("parent_item_color"), "", True))
            End While
            ' An empty table still returns True, with an empty list rather than Nothing.
            Return True
        Catch ex As Exception
            ' On failure, col is Nothing if opening the connection failed. Otherwise it is a list
            ' holding whatever colours were added before the error.
            LogMsg(LogLevel.Error, "An exception occured while loading properties from the database. {0}", ex)
        Finally
            If reader IsNot Nothing Then reader.Close()
            'If we opened the connection then close it.
            If opened = True Then
                s.Close()
            End If
        End Try
        Return False
    End Function
#End Region

End Class
