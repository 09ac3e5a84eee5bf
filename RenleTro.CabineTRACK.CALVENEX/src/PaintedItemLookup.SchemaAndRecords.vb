' Reads glaze pallet item rows and master item code rows through either a SQL Server or a SQL
' Server Compact connection, lists the tables and columns a connection exposes, and builds the
' local compact database and its tables from the class's TableRegistry. Each query method opens
' the connection only when it finds it closed, and closes it again only in that case, so a caller
' that passes an already open connection keeps it open. Results come back through a ByRef list,
' while the Boolean return tells whether the query ran to the end; the query methods log failures
' instead of throwing them. CreateDatabaseFile makes a new database file and runs every registered
' CREATE statement. CreateMissingTables compares the registry keys with GetTableNames and creates
' only the absent tables; both methods set the shared _databaseReady flag. The record classes at
' the end carry the data these queries and their callers pass around.
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Runtime.Serialization
Imports RenleTro.Data
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.Logger
Imports RenleTro.Logger.AppLogger
Imports RenleTro.CabineTRACK.CALVENEX.Comm

Partial Public Class PaintedItemLookup

    '== section ============================================================================================
    '== name ==
    ' Glaze Line Topic

    '== procedure ==========================================================================================
    '== name ==
    ' ReadPalletItems
    Private Function ReadPalletItems(ByVal Connection As IDbConnection, ByVal PalletID As String,
      ByRef GlazePalletItemRecords As List(Of GlazePalletItemRecord)) As Boolean

        ' The list is replaced before anything can fail, so the caller always gets a list. If the
        ' pallet has no rows, the method returns True with an empty list.
        GlazePalletItemRecords = New List(Of GlazePalletItemRecord)
        ' Rows come back sorted by pallet and then by item base. The merge further down searches
        ' the whole list, so its result does not depend on this order.
        Dim SQL As String = "SELECT PalletID, " &
                            "ItemBase, " &
                            "BaseLength, " &
                            "BaseWidth, " &
                            "Quantity, " &
                            "Species, " &
                            "Style, " &
                            "OrderNo, " &
                            "Color, " &
                            "ProductGroup, " &
                            "ModularDetailCharacteristics," &
                            "ProcessCode " &
                            "FROM moItemLoc " &
                            "WHERE PalletID= @PalletID " &
                            "ORDER BY PalletID,ItemBase"
        ' ConnectionOpen records that this method did the opening, so Finally closes only a
        ' connection it opened itself and leaves a caller's open connection untouched.
        Dim ConnectionOpen As Boolean = False
        Dim SQLReader As IDataReader = Nothing
        Try
            If Connection.State = ConnectionState.Closed Then
                Connection.Open()
                ConnectionOpen = True
            End If

            Dim SQLCmd As IDbCommand = Connection.CreateCommand

            SQLCmd.CommandText = SQL
            ' Each provider's command accepts only its own parameter type, so the helper for the
            ' matching provider builds it. For any other connection type no parameter is added.
            If TypeOf Connection Is SqlConnection Then
                SQLCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", PalletID, 8, False))
            ElseIf TypeOf Connection Is SqlCeConnection Then
                SQLCmd.Parameters.Add(SqlCeConnectionManager.AsSqlParameter("@PalletID", PalletID, 8, False))
            End If

            SQLReader = SQLCmd.ExecuteReader
            Do While SQLReader.Read
                Dim GPIR As New GlazePalletItemRecord

                ' Columns are matched by the name the reader reports, so their order in the SELECT
                ' does not matter, and a selected column without a Case below is simply skipped.
                For Ctr As Integer = 0 To SQLReader.FieldCount - 1
                    Dim FieldName As String = SQLReader.GetName(Ctr)
                    Select Case FieldName
                        Case "PalletID"
                            GPIR.PalletID = GetStringValue(SQLReader(Ctr), "", True)
                        Case "ItemBase"
                            GPIR.ItemBase = GetStringValue(SQLReader(Ctr), "", True)
                        Case "Color"
                            GPIR.Color = GetStringValue(SQLReader(Ctr), "", True)
                        Case "OrderNo"
                            GPIR.OrderNo = GetStringValue(SQLReader(Ctr), "", True)
                        Case "Quantity"
                            GPIR.Quantity = GetIntegerValue(SQLReader(Ctr), 255)
                        Case "ParentItemBase"
                            GPIR.ParentItemBase = GetStringValue(SQLReader(Ctr), "", True)
                        Case "BaseLength"
                            GPIR.Length = GetDecimalValue(SQLReader(Ctr), Decimal.Zero)
                        Case "BaseWidth"
                            GPIR.Width = GetDecimalValue(SQLReader(Ctr), Decimal.Zero)
                        Case "Style"
                            GPIR.Style = GetStringValue(SQLReader(Ctr), "", True)
                        Case "ProductGroup"
                            GPIR.ProductGroup = GetStringValue(SQLReader(Ctr), "", True)
                        Case "ModularDetailCharacteristics"
                            GPIR.ModularDetailCharacteristics = GetStringValue(SQLReader(Ctr), "", True)
                        Case "ProcessCode"
                            ' CByte throws OverflowException for any value outside 0 to 255; for
                            ' example, a ProcessCode of 300 goes to the Catch, and the method
                            ' returns False.
                            GPIR.ProcessCode = CByte(GetIntegerValue(SQLReader(Ctr), 255))
                    End Select
                Next
                ' Rows that share PalletID and ItemBase fold into the first record found, with
                ' their quantities summed. For example, two rows for the same item with Quantity 2
                ' and 3 end up as one entry with Quantity 5, and the other fields keep the first
                ' row's values. The search is linear over the list, once per row.
                Dim Found As Boolean = False
                For Each GlazePalletItemRecord As GlazePalletItemRecord In GlazePalletItemRecords
                    If GlazePalletItemRecord.PalletID = GPIR.PalletID AndAlso GlazePalletItemRecord.ItemBase = GPIR.ItemBase Then
                        GlazePalletItemRecord.Quantity += GPIR.Quantity
                        Found = True
                        Exit For
                    End If
                Next
                If Not Found Then
                    GlazePalletItemRecords.Add(GPIR)
                End If

            Loop
            ' Finally still runs after this Return, so the reader and a connection opened here are
            ' closed before the caller continues.
            Return True

        Catch ex As Exception
            ' Any failure, including one from Open, lands here. Records already added stay in the
            ' list, and after Finally runs the method returns False.
            LogMsg(LogLevel.MINIMAL, "sql question", ex)

        Finally
            ' The reader is closed before the connection, because a connection should not be
            ' closed while a reader is still open on it.
            If SQLReader IsNot Nothing Then SQLReader.Close()
            If ConnectionOpen Then Connection.Close()
        End Try
        Return False
    End Function

    '== section ============================================================================================
    '== name ==
    ' Master Items Topic

    '== procedure ==========================================================================================
    '== name ==
    ' ReadMasterItems
    Private Function ReadMasterItems(ByVal Connection As IDbConnection, ByVal ItemBase As String,
      ByVal ProductGroup As String, ByRef MasterItemRecords As List(Of MasterItemRecord)) As Boolean

        ' As in ReadPalletItems, a fresh list is made first, and no matching rows gives an empty
        ' list with True.
        MasterItemRecords = New List(Of MasterItemRecord)

        Dim ConnectionOpen As Boolean = False
        Try
            If Connection.State = ConnectionState.Closed Then
                Connection.Open()
                ConnectionOpen = True
            End If

            ' Rows are ordered by Code, so the list follows that order for display or lookup.
            Dim SQL As String = "SELECT Code,CodeData " &
                                "FROM [moItm] " &
                                "WHERE ItemBase=@ItemBase " &
                                "AND ProductGroup=@ProductGroup " &
                                "Order By Code"
            Dim SQLCmd As IDbCommand = Connection.CreateCommand
            SQLCmd.CommandText = SQL
            If TypeOf Connection Is SqlConnection Then
                SQLCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemBase", ItemBase, 12, False))
                SQLCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ProductGroup", ProductGroup, 10, False))
            ElseIf TypeOf Connection Is SqlCeConnection Then
                SQLCmd.Parameters.Add(SqlCeConnectionManager.AsSqlParameter("@ItemBase", ItemBase, 12, False))
                SQLCmd.Parameters.Add(SqlCeConnectionManager.AsSqlParameter("@ProductGroup", ProductGroup, 10, False))
            End If

            ' Using disposes the reader on every exit, including the Return inside it, and then
            ' the outer Finally closes the connection if this method opened it.
            Using SQLReader As IDataReader = SQLCmd.ExecuteReader
                Do While SQLReader.Read
                    Dim MIR As New MasterItemRecord
                    ' Both columns are read by name, matching the two columns in the SELECT.
                    MIR.Code = GetStringValue(SQLReader("Code"), "", True)
                    MIR.CodeData = GetStringValue(SQLReader("CodeData"), "", True)
                    MasterItemRecords.Add(MIR)
                Loop
                Return True
            End Using

        Catch ex As Exception
            ' Unlike ReadPalletItems, a failure here sets the list to Nothing, so callers must
            ' check the return value before touching the list.
            MasterItemRecords = Nothing
            LogMsg(LogLevel.NORMAL, "Failed to GetMatchedMasterItemCodes:{0} - {1}", ItemBase, ProductGroup, ex)
        Finally
            If ConnectionOpen Then
                Connection.Close()
            End If
        End Try
        Return False
    End Function

    '== section ========================================================================================
    '== name ==
    ' Schema Topic
    '== procedure ==========================================================================================
    '== name ==
    ' GetTableNames
    Public Function GetTableNames(ByVal Connection As IDbConnection, ByRef TableNames As List(Of String)) As Boolean

        ' TableNames stays Nothing if Open fails. It becomes a list just before the query, so a
        ' failure while reading leaves a partial list and returns False.
        TableNames = Nothing
        Dim ConnectionOpen As Boolean = False
        Dim Reader As IDataReader = Nothing
        Try
            If Connection.State = System.Data.ConnectionState.Closed Then
                Connection.Open()
                ConnectionOpen = True
            End If
            TableNames = New List(Of String)
            Dim Cmd As IDbCommand = Connection.CreateCommand
            ' INFORMATION_SCHEMA.TABLES lists the tables on SQL Server and on the compact edition
            ' alike; the compact edition has no sysobjects.
            Cmd.CommandText = "SELECT TABLE_NAME AS [name] FROM INFORMATION_SCHEMA.TABLES"
            Reader = Cmd.ExecuteReader
            Do While Reader.Read
                ' The alias [name] lets the column be read under the same key that GetColumnNames
                ' uses.
                TableNames.Add(GetStringValue(Reader("name"), "", True))
            Loop
            Return True

        Catch ex As Exception
            LogMsg(LogLevel.MINIMAL, "Exception in GetColumnNames{0}", ex)
        Finally
            If Reader IsNot Nothing Then Reader.Close()
            If ConnectionOpen Then
                Connection.Close()
            End If
        End Try
        Return False

    End Function

    '== procedure ==========================================================================================
    '== name ==
    ' GetColumnNames
    Public Function GetColumnNames(ByVal Connection As IDbConnection, ByVal TableName As String,
      ByRef ColumNames As List(Of String)) As Boolean

        ' The same pattern as GetTableNames: Nothing if opening fails, otherwise a list that may
        ' be partial when the result is False.
        ColumNames = Nothing
        Dim ConnectionOpen As Boolean = False
        Dim Reader As IDataReader = Nothing
        Try
            If Connection.State = ConnectionState.Closed Then
                Connection.Open()
                ConnectionOpen = True
            End If
            ColumNames = New List(Of String)
            Dim Cmd As IDbCommand = Connection.CreateCommand
            ' OBJECT_ID gives NULL for a name it cannot resolve, and id=NULL matches no row, so an
            ' unknown table yields True with an empty list.
            Cmd.CommandText = String.Format("SELECT name FROM syscolumns " &
              "WHERE id=OBJECT_ID(N'{0}')", AsValueString(TableName, 128, False))
            Reader = Cmd.ExecuteReader
            Do While Reader.Read
                ColumNames.Add(GetStringValue(Reader("name"), "", True))
            Loop
            Return True

        Catch ex As Exception
            LogMsg(LogLevel.MINIMAL, "Exception in GetColumnNames{0}", ex)
        Finally
            If Reader IsNot Nothing Then Reader.Close()
            If ConnectionOpen Then
                Connection.Close()
            End If
        End Try
        Return False

    End Function

    '== procedure ==========================================================================================
    '== name ==
    ' CreateMissingTables
    Private Function CreateMissingTables() As Boolean

        ' The flag starts True; a failed CREATE, or a failed GetTableNames (then no table is
        ' checked), clears it. The function returns the flag.
        _databaseReady = True
        ' The connection is opened here, so GetTableNames finds it open and leaves it open for the
        ' CREATE commands that follow. This Open is not inside a Try, so its failure reaches the
        ' caller.
        Dim TableNames As List(Of String) = Nothing
        Dim Connection As New SqlCeConnection(_localHostDbConnectString)
        Connection.Open()

        If Me.GetTableNames(Connection, TableNames) Then
            For Each KVP As KeyValuePair(Of String, SQLTableInfo) In TableRegistry
                ' List.Contains compares strings exactly, including case. A registry key "moItm"
                ' is missing if the catalog reports "MOITM", and a CREATE would be attempted for
                ' it.
                If Not TableNames.Contains(KVP.Key) Then
                    LogMsg(LogLevel.DEBUG, "Creating table {0}", KVP.Key)
                    ' Each CREATE has its own Try, so one failed table does not stop the rest. The
                    ' failure still clears the ready flag.
                    Try
                        Dim Cmd As SqlCeCommand = Connection.CreateCommand
                        Cmd.CommandText = KVP.Value.CreateStatement
                        Cmd.ExecuteNonQuery()
                        LogMsg(LogLevel.DEBUG, "Created table {0}", KVP.Key)
                    Catch ex As Exception
                        LogMsg(LogLevel.NORMAL, "Failed to cereate table:{0}", ex)
                        _databaseReady = False
                    End Try
                End If
            Next
        Else
            _databaseReady = False
        End If
        Connection.Close()
        Return _databaseReady

    End Function

    '== procedure ==========================================================================================
    '== name ==
    ' CreateDatabaseFile
    Private Function CreateDatabaseFile(ByVal DataSourceFileName As String, ByVal ConnectionString As String) As Boolean
        Try
            ' GetDirectoryName takes the folder part of the file path, and CreateDirectory also
            ' creates any missing parent folders.
            Dim Path As String = System.IO.Path.GetDirectoryName(DataSourceFileName)
            If Not System.IO.Directory.Exists(Path) Then
                System.IO.Directory.CreateDirectory(Path)
            End If

            ' SqlCeEngine.CreateDatabase makes the file named in the connection string and throws
            ' if that file already exists. The Catch below then logs the error and the method
            ' returns False.
            Dim SQLCE As New SqlCeEngine(ConnectionString)
            SQLCE.CreateDatabase()

            Dim Connection As New SqlCeConnection(ConnectionString)
            Connection.Open()
            ' CreateAllTables logs each failed CREATE itself. _databaseReady is set once that call
            ' returns, whatever the individual statements did.
            CreateAllTables(Connection)
            Connection.Close()

            Me._databaseReady = True
            Return True

        Catch ex As Exception
            LogMsg(LogLevel.MINIMAL, "Failed to create new database:{0}", ex)
        End Try
        Return False
    End Function

    '== procedure ==========================================================================================
    '== name ==
    ' CreateAllTables
    Private Function CreateAllTables(ByVal Connection As SqlCeConnection) As Boolean
        Try
            ' Every registered table is created, with no check for tables that already exist; that
            ' is why this runs right after a brand new file is made. The inner Try keeps going
            ' past a failed statement, and the method still returns True.
            For Each SQLTableInfo As SQLTableInfo In TableRegistry.Values
                Try
                    Dim Cmd As SqlCeCommand = Connection.CreateCommand
                    Cmd.CommandText = SQLTableInfo.CreateStatement
                    Cmd.ExecuteNonQuery()
                Catch ex As Exception
                    LogMsg(LogLevel.MINIMAL, "Failed to create table:{0}", ex)
                End Try
            Next
            Return True

        Catch ex As Exception
            LogMsg(LogLevel.MINIMAL, "Failed to create table:{0}", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' SQLTableInfo pairs a table name with its CREATE and SELECT text. The table creation code
    ''' runs only CreateStatement, and TableRegistry uses the table name as its key.
    ''' </summary>
    Public Class SQLTableInfo
        Public TableName As String
        Public CreateStatement As String
        Public SelectStatement As String

        ''' <summary>
        ''' The parameterless constructor leaves all three fields Nothing, so they must be filled in
        ''' before CreateStatement is run.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal TableName As String, ByVal SQLCreate As String, ByVal SQLSelect As String)
            Me.TableName = TableName
            CreateStatement = SQLCreate
            SelectStatement = SQLSelect
        End Sub
    End Class

End Class

''' <summary>
''' ReadMasterItems fills only Code and CodeData. The other fields stay Nothing unless another
''' caller sets them.
''' </summary>
Public Class MasterItemRecord
    Public TYPE As String
    Public LocationID As String
    Public Code As String
    Public CodeData As String
    Public CodeData2 As String

    ''' <summary>
    ''' For example, Code "A" with CodeData "B" gives "A=B". A Nothing value shows as empty text, so
    ''' Code "A" alone gives "A=".
    ''' </summary>
    Public Function DisplayString() As String
        Return String.Format("{0}={1}", Code, CodeData)
    End Function

End Class

Public Class PaintedItemRecord
    Public ComponentItemBase As String
    Public ComponentItemDescription As String
    Public ParentItemColor As String
    Public ParentItemBase As String
    Public ParentItemDescription As String
End Class

''' <summary>
''' Unlike the Byte ProcessCode read for pallet items, both process codes here are Int32.
''' </summary>
Public Class FinishPaintedItemRecord
    Public Property ParentItemColor As String
    Public Property ComponentItemBase As String
    Public Property ComponentItemDescription As String
    Public Property ComponentItemProcessCode As Int32

    Public Property ParentItemBase As String
    Public Property ParentItemDescription As String
    Public Property ParentItemProcessCode As Int32
End Class


''' <summary>
''' The Order values fix the member order in the serialized form. Orders 0 to 18 are IsRequired, so
''' the data contract deserializer rejects data missing any of those 19 members, while the 11
''' members from Order 19 on may be absent.
''' </summary>
<DataContract()>
<Serializable()>
Public Class RFIDItemBaseRecord

    <DataMember(IsRequired:=True, Order:=0)>
    Public ItemBase As String

    <DataMember(IsRequired:=True, Order:=1)>
    Public Description As String

    <DataMember(IsRequired:=True, Order:=2)>
    Public Length As Decimal

    <DataMember(IsRequired:=True, Order:=3)>
    Public Width As Decimal

    <DataMember(IsRequired:=True, Order:=4)>
    Public Thickness As Decimal

    <DataMember(IsRequired:=True, Order:=5)>
    Public Species As String

    <DataMember(IsRequired:=True, Order:=6)>
    Public SpeciesCharacteristic As String

    <DataMember(IsRequired:=True, Order:=7)>
    Public ExteriorColor As String

    <DataMember(IsRequired:=True, Order:=8)>
    Public FinishingCharacteristic As String

    <DataMember(IsRequired:=True, Order:=9)>
    Public Style As String

    <DataMember(IsRequired:=True, Order:=10)>
    Public InsertProfile As String

    <DataMember(IsRequired:=True, Order:=11)>
    Public InsertCharacteristic As String

    <DataMember(IsRequired:=True, Order:=12)>
    Public InsertLength As Decimal

    <DataMember(IsRequired:=True, Order:=13)>
    Public InsertWidth As Decimal

    <DataMember(IsRequired:=True, Order:=14)>
    Public InsertThickness As Decimal

    <DataMember(IsRequired:=True, Order:=15)>
    Public ProductGroup As String

    <DataMember(IsRequired:=True, Order:=16)>
    Public SubType1 As String

    <DataMember(IsRequired:=True, Order:=17)>
    Public PickLocation As String

    <DataMember(IsRequired:=True, Order:=18)>
    Public Department As String

    <DataMember(IsRequired:=False, Order:=19)>
    Public ModularLength As String

    <DataMember(IsRequired:=False, Order:=20)>
    Public ModularWidth As String

    <DataMember(IsRequired:=False, Order:=21)>
    Public ModularDetail As String

    <DataMember(IsRequired:=False, Order:=22)>
    Public SpecialCharacteristics As String

    <DataMember(IsRequired:=False, Order:=23)>
    Public InsertType As String

    <DataMember(IsRequired:=False, Order:=24)>
    Public InsideProfileHZ As String

    <DataMember(IsRequired:=False, Order:=25)>
    Public InsideProfileVT As String

    <DataMember(IsRequired:=False, Order:=26)>
    Public OutsideProfileHZ As String

    <DataMember(IsRequired:=False, Order:=27)>
    Public OutSideProfileVT As String

    <DataMember(IsRequired:=False, Order:=28)>
    Public SubType2 As String

    <DataMember(IsRequired:=False, Order:=29)>
    Public ModularDetailCharacteristics As String

    ''' <summary>
    ''' All 30 members are joined with "|" in Order sequence, and a Nothing string shows as empty
    ''' text between two bars. Decimal.ToString uses the current culture, so a Length of 12.5 may
    ''' print as "12,5".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}|{1}|{2}|{3}|{4}|{5}|{6}|{7}|{8}|{9}|{10}|{11}|{12}|{13}|{14}|{15}|{16}|{17}|{18}|{19}|{20}|{21}|{22}|{23}|{24}|{25}|{26}|{27}|{28}|{29}",
                             New Object() {Me.ItemBase, Me.Description, Me.Length.ToString, Me.Width.ToString, Me.Thickness.ToString, Me.Species, Me.SpeciesCharacteristic, Me.ExteriorColor, Me.FinishingCharacteristic, Me.Style, Me.InsertProfile, Me.InsertCharacteristic, Me.InsertLength.ToString, Me.InsertWidth.ToString, Me.InsertThickness.ToString, Me.ProductGroup, Me.SubType1, Me.PickLocation, Me.Department, Me.ModularLength, Me.ModularWidth, Me.ModularDetail, Me.SpecialCharacteristics, Me.InsertType, Me.InsideProfileHZ, Me.InsideProfileVT, Me.OutsideProfileHZ, Me.OutSideProfileVT, Me.SubType2, Me.ModularDetailCharacteristics})
    End Function
End Class
