' Holds application-wide helpers and small data types for the recoding station. The helpers cache
' a shared data folder path, build an SQL connection string from App.Configuration, and read user
' idle time through the Win32 GetLastInputInfo call. The record classes cover tag repair, code
' buttons and tag write attempts. GetIdleTimeSpan and GetLastUserInputTime both fill a
' LASTINPUTINFO whose cbSize must be set before the call. A WriteTagRecord follows one tag through
' its statuses and counts as expired once 2.5 seconds pass since LastSeen.
Imports RenleTro
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports RenleTro.CabineTRACK.CALVENEX

Public Module Globals
    <Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetLastInputInfo")> _
    Public Function GetLastInputInfo(ByRef plii As LASTINPUTINFO) As Boolean
    End Function

    ''' <summary>
    ''' Builds the path once and returns the cached string afterwards, because the Static local
    ''' keeps its value between calls. Company and product names become two nested folders under the
    ''' common application data folder, with illegal file name characters replaced by underscores.
    ''' The folder is not created here.
    ''' </summary>
    Public Function GetCommonAppDataPath() As String
        Static CommonAppDataPath As String = Nothing

        If CommonAppDataPath Is Nothing Then
            CommonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            CommonAppDataPath = IO.Path.Combine(CommonAppDataPath, RenleTro.Utility.Misc.RemoveIllegalCharsInFileName(My.Application.Info.CompanyName, "_"))
            CommonAppDataPath = IO.Path.Combine(CommonAppDataPath, RenleTro.Utility.Misc.RemoveIllegalCharsInFileName(My.Application.Info.ProductName, "_"))
        End If

        Return CommonAppDataPath
    End Function

    Friend Function GetSQLConnectionString(ByVal InitialCatalog As String) As String
        ' Settings are read from App.Configuration on every call, so a changed data source or
        ' login applies to the next string built.
        Dim Builder As New SqlClient.SqlConnectionStringBuilder()
        Builder.ApplicationName = My.Application.Info.ProductName
        Builder.ConnectTimeout = 5   'seconds
        Builder.DataSource = App.Configuration.SQLDataSource
        Builder.InitialCatalog = InitialCatalog   'Database
        ' Under Mono a WCF client leaves an ambient transaction on its thread; SQL must not join it.
        Builder.Enlist = False
        ' With integrated security the Windows identity is used, and the stored user and password
        ' are left out of the string.
        If App.Configuration.SQLIntegratedSecurity = True Then
            Builder.IntegratedSecurity = True
        Else
            Builder.IntegratedSecurity = False
            Builder.UserID = App.Configuration.SQLUser
            Builder.Password = App.Configuration.SQLPassword
        End If

        Return Builder.ConnectionString
    End Function

    Public Function GetIdleTimeSpan() As TimeSpan
        Dim lii As New LASTINPUTINFO
        ' GetLastInputInfo requires cbSize to hold the structure size, or the call fails.
        lii.cbSize = CUInt(System.Runtime.InteropServices.Marshal.SizeOf(lii))
        lii.dwTime = 0

        If GetLastInputInfo(lii) = True Then
            ' Both counts are milliseconds since system start. For example, TickCount 120000 and
            ' dwTime 90000 give 30 seconds idle. The difference is taken modulo 2^32, as both are
            ' the same 32-bit tick count: the signed TickCount goes negative after 24.9 days.
            Return TimeSpan.FromMilliseconds((Environment.TickCount - CLng(lii.dwTime)) And &HFFFFFFFFL)
        End If

        ' A failed call reports zero idle time, which callers cannot tell apart from input that
        ' just happened.
        Return New TimeSpan(0)
    End Function

    Public Function GetLastUserInputTime() As DateTime
        Dim lii As New LASTINPUTINFO
        lii.cbSize = CUInt(System.Runtime.InteropServices.Marshal.SizeOf(lii))

        If GetLastInputInfo(lii) = True Then
            ' Subtracting the idle span from the current local time gives when the last input
            ' happened. The same modulo 2^32 difference as in GetIdleTimeSpan keeps this valid
            ' after the tick count wraps.
            Return Now.Subtract(TimeSpan.FromMilliseconds((Environment.TickCount - CLng(lii.dwTime)) And &HFFFFFFFFL))
        End If

        ' Nothing for a DateTime is DateTime.MinValue, and callers receive that when the call
        ' fails.
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects the tag IDs involved in re-finishing one item: the current tag, the finish tag, and
    ''' optionally the pre-finish observation and the finish record.
    ''' </summary>
    Public Class FinishTagRepair
        Public CurrentTagId As IAWCTag = Nothing
        Public FinishTagId As IAWCTag = Nothing

        'Optional
        Public PreFinishTagObs As TagObservation = Nothing
        Public FinishItemRecord As PaintedItemRecord = Nothing

        Public Sub New()

        End Sub

        Public Sub New(ByVal CurrentTagId As IAWCTag)
            ' The given tag is passed through EPCEncodingFactory.Create and cast back to IAWCTag,
            ' so the stored value is what the factory returns. SetFinishTagId treats the finish
            ' tag the same way.
            Me.CurrentTagId = CType(EPCEncodingFactory.Create(CurrentTagId), IAWCTag)
        End Sub

        Public ReadOnly Property PreFinishTagId() As IAWCTag
            Get
                ' Without a pre-finish observation the ID is Nothing rather than an error.
                If PreFinishTagObs IsNot Nothing Then
                    Return PreFinishTagObs.CALVENEXTag
                End If

                Return Nothing
            End Get
        End Property

        Public Sub SetFinishTagId(ByVal calvenexTag As IAWCTag)
            Me.FinishTagId = CType(EPCEncodingFactory.Create(calvenexTag), IAWCTag)
        End Sub
    End Class

    Public Class CodeInfo
        Public Code As String
        Public Data1 As String
        Public IsGlaze As Boolean
        Public IsSPCCHR As Boolean

        Public ReadOnly Property ButtonText() As String
            Get
                ' Puts Code and Data1 on two lines; for example, Code "G12" and Data1 "Walnut"
                ' show as G12 above Walnut.
                Return String.Format("{0}{1}{2}", Code, Environment.NewLine, Data1)
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Single-line form of the same values, for example "G12 Walnut".
            Return String.Format("{0} {1}", Code, Data1)
        End Function

        Public Sub New()
        End Sub
        Public Sub New(ByVal Code As String, ByVal Data1 As String)
            Me.Code = Code
            Me.Data1 = Data1
        End Sub
        Public Sub New(ByVal Code As String, ByVal Data1 As String, ByVal IsSPCCHR As Boolean)
            ' Chains to the two-argument constructor, so Code and Data1 are set before the flag.
            Me.New(Code, Data1)
            Me.IsSPCCHR = IsSPCCHR
        End Sub
    End Class

    Public Class WriteTagRecord
        Public Enum TagStatus
            None
            Read
            WriteError
            WriteSuccess
            Verified
            Expired
            MultiTagError
        End Enum

        ''' <summary>
        ''' Age limit, measured from LastSeen, after which IsExpired turns true.
        ''' </summary>
        Private Const ExpireTime As Integer = 2500 'milliseconds

        Private mLastRFIDTagRead As RFID.ThingMagic.C1G2.RFIDTag
        Private mNewTag As CALVENEX96
        Private mFirstSeen As DateTime
        Private mLastSeen As DateTime
        Private mLastError As String
        Private mStatus As TagStatus = TagStatus.None

        Public Overrides Function ToString() As String
            ' Shows the error message when no RFID tag is held, otherwise the read tag, then the
            ' status and, if present, the new tag.
            Dim Ret As String = If(mLastRFIDTagRead Is Nothing, mLastError, mLastRFIDTagRead.ToString()) & ", " & mStatus.ToString()
            If NewTag IsNot Nothing Then Ret = Ret & ", " & NewTag.ToString()
            Return Ret
        End Function
        ''' <summary>
        ''' Records a multi-tag failure with no tag. FirstSeen and LastSeen stay at
        ''' DateTime.MinValue, so IsExpired is true at once.
        ''' </summary>
        Public Sub New(ByVal ErrMsg As String)
            mStatus = TagStatus.MultiTagError
            mLastError = ErrMsg
        End Sub
        Public Sub New(ByVal RFIDTag As RFID.ThingMagic.C1G2.RFIDTag)
            mLastRFIDTagRead = RFIDTag
            mNewTag = Nothing
            mFirstSeen = DateTime.Now
            mLastSeen = DateTime.Now
            ' A read with no new tag starts at status None, while the overload with a new tag
            ' starts at Read.
            mStatus = TagStatus.None
        End Sub
        Public Sub New(ByVal RFIDTag As RFID.ThingMagic.C1G2.RFIDTag, ByVal NewTag As CALVENEX96)
            mLastRFIDTagRead = RFIDTag
            mNewTag = New CALVENEX96(NewTag) 'So we don't hang on to a reference to the user's buffer
            mFirstSeen = DateTime.Now
            mLastSeen = DateTime.Now
            mStatus = TagStatus.Read
        End Sub

        ''' <summary>
        ''' Refreshes LastSeen together with the status, which restarts the 2500 ms expiry window.
        ''' Setting Status directly does not.
        ''' </summary>
        Public Sub Update(ByVal NewStatus As TagStatus)
            mLastSeen = DateTime.Now()
            mStatus = NewStatus
        End Sub

        Public ReadOnly Property IsExpired() As Boolean
            Get
                ' For example, last seen 3000 ms ago gives true, and 2000 ms ago gives false.
                Return DateTime.Now.Subtract(mLastSeen).TotalMilliseconds > ExpireTime
            End Get
        End Property
        Public Property Status() As TagStatus
            Get
                Return mStatus
            End Get
            Set(ByVal value As TagStatus)
                mStatus = value
            End Set
        End Property
        Public ReadOnly Property FirstSeen() As DateTime
            Get
                Return mFirstSeen
            End Get
        End Property
        Public Property LastSeen() As DateTime
            Get
                Return mLastSeen
            End Get
            Set(ByVal value As DateTime)
                mLastSeen = value
            End Set
        End Property
        Public Property LastError() As String
            Get
                Return mLastError
            End Get
            Set(ByVal value As String)
                mLastError = value
            End Set
        End Property
        Public ReadOnly Property RFIDTag() As RFID.ThingMagic.C1G2.RFIDTag
            Get
                Return mLastRFIDTagRead
            End Get
        End Property
        Public ReadOnly Property TagTID() As String
            Get
                ' Empty string for error records, which carry no RFID tag.
                If mLastRFIDTagRead Is Nothing Then Return ""
                Return mLastRFIDTagRead.TagDataHexString
            End Get
        End Property

        Public ReadOnly Property NewTag() As CALVENEX96
            Get
                Return mNewTag
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Mirrors the Win32 LASTINPUTINFO layout: two 32-bit unsigned fields in declaration order, the
    ''' second holding the tick count of the last input.
    ''' </summary>
    Public Structure LASTINPUTINFO
        Public cbSize As UInteger
        Public dwTime As UInteger
    End Structure
End Module
