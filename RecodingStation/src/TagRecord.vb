' Keeps per-tag tracking records for a recoding station, in two keyed collections: one for tags
' being read, one for tags being written. Callers build a TagRecord or WriteTagRecord and pass it
' to its manager's UpsertTagRecord. The first record for a key is stored as given. Later records
' with the same key only push their status into the stored one, which also refreshes its LastSeen,
' so FirstSeen and the stored tags stay from the first sighting. Callers can then read IsExpired,
' 2.5 seconds after the last sighting, to find records that have gone quiet.
Imports System.Collections.Concurrent
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.Reader
Imports RenleTro.RFID
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Utility
Imports RenleTro.Logger

''' <summary>
''' Sorted by the original tag's UniqueId, so each physical tag has at most one record.
''' </summary>
Public Class RecodeTagManager
    Inherits SortedDictionary(Of ULong, TagRecord)

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Any exception is logged and swallowed, so a failed upsert leaves the collection unchanged
    ''' and the caller is not told.
    ''' </summary>
    Public Sub UpsertTagRecord(ByVal TagRec As TagRecord)
        Try
            ' A record from the parameterless constructor has no OriginalTag, so this line throws
            ' and the record is only logged.
            If ContainsKey(TagRec.OriginalTag.UniqueId) Then
                ' The stored record keeps its own tags and FirstSeen; only the status and LastSeen
                ' change.
                Item(TagRec.OriginalTag.UniqueId).Update(TagRec.Status)
            Else
                Add(TagRec.OriginalTag.UniqueId, TagRec)
            End If
        Catch e As Exception
            AppLogger.LogMsg(LogLevel.Minimal, "Error trying to add new tag record {0}", e.Message)
        End Try
    End Sub

End Class

''' <summary>
'''  TagRecord Class holds all data for each tag that is read or seen
''' </summary>
''' <remarks></remarks>
Public Class TagRecord
    ''' <summary>
    ''' Milliseconds without a sighting before IsExpired turns true.
    ''' </summary>
    Private Const TagExpirationMS As Integer = 2500

    Private mOriginalTag As IAWCTag
    Private mNewTag As IAWCTag
    Private mFirstSeen As DateTime
    Private mLastSeen As DateTime
    Private mLastErrorMsg As String
    Private mStatus As TagStatus
    Public Enum TagStatus
        None
        Read
        WriteError
        WriteSuccess
        Expired
        WrongItemNumber
        Success
        Visibility
        RecodeLookupFailed
        WouldRequireConversion
    End Enum
    Public Sub New()
        mStatus = TagStatus.None
        mOriginalTag = Nothing
        mNewTag = Nothing
        mFirstSeen = Now
        mLastSeen = Now
        mStatus = TagStatus.None
    End Sub
    Public Sub New(OriginalTag As IAWCTag)
        mStatus = TagStatus.None

        ' Throws InvalidCastException unless the tag is an EPCEncoding. The factory's result is
        ' stored, not the argument.
        mOriginalTag = EPCEncodingFactory.Create(DirectCast(OriginalTag, EPCEncoding))
        mNewTag = Nothing
        mFirstSeen = Now
        mLastSeen = Now
        ' A record with no new tag ends as WrongItemNumber, replacing the None set above.
        mStatus = TagStatus.WrongItemNumber
    End Sub
    Public Sub New(OriginalTag As IAWCTag, NewTag As IAWCTag)
        mStatus = TagStatus.None

        mOriginalTag = EPCEncodingFactory.Create(DirectCast(OriginalTag, EPCEncoding))
        mNewTag = EPCEncodingFactory.Create(DirectCast(NewTag, EPCEncoding))
        mFirstSeen = Now
        mLastSeen = Now
        ' Having both tags means a recode target was found, so the record starts as Read.
        mStatus = TagStatus.Read
    End Sub
    ''' <summary>
    ''' Counts as a fresh sighting, which restarts the expiry window.
    ''' </summary>
    Public Sub Update(NewStatus As TagStatus)
        mLastSeen = Now
        mStatus = NewStatus
    End Sub

    Public ReadOnly Property IsExpired As Boolean
        Get
            ' Example: last seen at 10:00:00.000 and checked at 10:00:02.600 gives 2600 ms, above
            ' 2500, so the record is expired. Exactly 2500 ms is not yet expired.
            Return Now.Subtract(mLastSeen).TotalMilliseconds > TagExpirationMS
        End Get
    End Property
    Property Status As TagStatus
        Get
            Return mStatus
        End Get
        Set(value As TagStatus)
            mStatus = value
        End Set
    End Property

    ReadOnly Property FirstSeen As DateTime
        Get
            Return Me.mFirstSeen
        End Get
    End Property
    Property LastSeen As DateTime
        Get
            Return Me.mLastSeen
        End Get
        Set(value As DateTime)
            Me.mLastSeen = value
        End Set
    End Property
    Property LastError As String
        Get
            Return Me.mLastErrorMsg
        End Get
        Set(value As String)
            Me.mLastErrorMsg = value
        End Set
    End Property

    ReadOnly Property OriginalTag As IAWCTag
        Get
            Return Me.mOriginalTag
        End Get
    End Property
    ReadOnly Property NewTag As IAWCTag
        Get
            Return Me.mNewTag
        End Get
    End Property

End Class

''' <summary>
''' Keyed by the tag's TID text rather than its EPC.
''' </summary>
Public Class WriteTagManager
    Inherits SortedDictionary(Of String, WriteTagRecord)

    Public Sub New()

    End Sub
    Public Sub UpsertTagRecord(ByVal TagRec As WriteTagRecord)
        Try
            ' TIDAsString is Nothing when the TID is missing or empty. SortedDictionary rejects a
            ' Nothing key with ArgumentNullException, which the Catch below logs.
            If ContainsKey(TagRec.TIDAsString) Then
                Item(TagRec.TIDAsString).Update(TagRec.Status)
            Else
                Add(TagRec.TIDAsString, TagRec)
            End If
        Catch e As Exception
            AppLogger.LogMsg(LogLevel.Minimal, "Error trying to add new tag record {0}", e.Message)
        End Try
    End Sub

End Class

Public Class WriteTagRecord
    Private Const TagExpirationMS As Integer = 2500

    Private mOriginalTag As EPCEncoding
    Private mTagTID As UInt16()
    Private mNewTag As EPCEncoding
    Private mFirstSeen As DateTime
    Private mLastSeen As DateTime
    Private mErrorCode As TagError
    Private mLastErrorMsg As String
    Private mStatus As TagStatus
    Public Enum TagError
        None
        Success
        NewTagError
        MultiTagError
        AlreadyVerified
        NotCALVENEXTag
        WrongItemNumber
        RecodeLookupFailed
    End Enum
    Public Enum TagStatus
        None
        Read
        WriteError
        WriteSuccess
        Verified
        AlreadyCALVENEXTag
        NotCALVENEXTag
        Visibility
        WrongItemNumber
        RecodeLookupFailed
        TooManyTagsPresented
        Expired
        CALVENEXEncodingMismatch
    End Enum
    Public Sub New()
        mStatus = TagStatus.None
        mOriginalTag = Nothing
        mNewTag = Nothing
        mFirstSeen = Now
        mLastSeen = Now
        mStatus = TagStatus.None
    End Sub
    ''' <summary>
    ''' Error-only record: its tags, TID and timestamps stay at their defaults. FirstSeen and
    ''' LastSeen are DateTime.MinValue, so IsExpired is true at once, and the missing TID stops it
    ''' from being upserted.
    ''' </summary>
    Public Sub New(ErrMsg As String, ErrorCode As TagError)
        mStatus = TagStatus.None
        mErrorCode = ErrorCode
        mLastErrorMsg = ErrMsg
    End Sub

    Public Sub New(OriginalTag As EPCEncoding, TagTID As UInt16())
        mStatus = TagStatus.None

        mOriginalTag = EPCEncodingFactory.Create(OriginalTag)
        ' Stores ArrayEx.Clone's result, so later changes the caller makes to its array do not
        ' reach this record.
        mTagTID = ArrayEx.Clone(TagTID)
        mNewTag = Nothing
        mFirstSeen = Now
        mLastSeen = Now
        ' A record made without a new tag starts as AlreadyCALVENEXTag.
        mStatus = TagStatus.AlreadyCALVENEXTag
    End Sub
    Public Sub New(OriginalTag As EPCEncoding, TagTID As UInt16(), NewTag As EPCEncoding)
        mStatus = TagStatus.None

        mOriginalTag = EPCEncodingFactory.Create(OriginalTag)
        mTagTID = ArrayEx.Clone(TagTID)
        mNewTag = EPCEncodingFactory.Create(NewTag)
        mFirstSeen = Now
        mLastSeen = Now
        mStatus = TagStatus.Read
    End Sub

    Public Sub Update(NewStatus As TagStatus)
        mLastSeen = Now
        mStatus = NewStatus
    End Sub
    Public ReadOnly Property IsSuccess As Boolean
        Get
            ' Needs both a Verified status and a Success error code. No constructor sets Success,
            ' so it stays false until the ErrorCode property is set to Success.
            Return mStatus = TagStatus.Verified And mErrorCode = TagError.Success
        End Get
    End Property

    Public ReadOnly Property IsExpired As Boolean
        Get
            Return Now.Subtract(mLastSeen).TotalMilliseconds > TagExpirationMS
        End Get
    End Property
    Property Status As TagStatus
        Get
            Return mStatus
        End Get
        Set(value As TagStatus)
            mStatus = value
        End Set
    End Property
    Property ErrorCode As TagError
        Get
            Return mErrorCode
        End Get
        Set(value As TagError)
            mErrorCode = value
        End Set
    End Property
    ReadOnly Property FirstSeen As DateTime
        Get
            Return Me.mFirstSeen
        End Get
    End Property
    Property LastSeen As DateTime
        Get
            Return Me.mLastSeen
        End Get
        Set(value As DateTime)
            Me.mLastSeen = value
        End Set
    End Property
    Property LastError As String
        Get
            Return Me.mLastErrorMsg
        End Get
        Set(value As String)
            Me.mLastErrorMsg = value
        End Set
    End Property

    ReadOnly Property OriginalTag As EPCEncoding
        Get
            Return Me.mOriginalTag
        End Get
    End Property
    ReadOnly Property TIDAsString As String
        Get
            ' Null and zero-length TIDs both give Nothing.
            If mTagTID Is Nothing OrElse mTagTID.Length = 0 Then Return Nothing
            Return mTagTID.AsString(, "")
        End Get
    End Property
    ReadOnly Property TIDAsBytes As Byte()
        Get
            ' Only Nothing is checked here. A zero-length TID still goes through ByteWriter.
            If mTagTID Is Nothing Then Return Nothing
            Dim bw As New ByteWriter
            bw.Write(Me.mTagTID)
            Return bw.Data
        End Get
    End Property
    ReadOnly Property NewTag As EPCEncoding
        Get
            Return Me.mNewTag
        End Get
    End Property

End Class
