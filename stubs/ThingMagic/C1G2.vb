' Stand-in for the RFID reader's driver library (simulated reader, see MercuryComm.vb and README):
' the EPC Class-1 Generation-2 types.
Imports RenleTro.RFID.EPCglobal.TDS

Namespace C1G2

    Public Enum MemoryBank As Byte
        Reserved = 0
        EPC = 1
        TID = 2
        User = 3
    End Enum

    Public Enum Session As Byte
        S0 = 0
        S1 = 1
        S2 = 2
        S3 = 3
    End Enum

    Public Enum Target As Byte
        A = 0
        B = 1
    End Enum

    Public Enum AccessStatus As Byte
        Success = 0
        Failed = 1
    End Enum

    ''' <summary>The error codes a Gen2 tag replies with.</summary>
    Public Enum ErrorCodes As Byte
        Other = 0
        MemoryOverrun = 3
        MemoryLocked = 4
        InsufficientPower = 11
        NonSpecific = 15
    End Enum

    Public Enum WriteResult As Byte
        Success = 0
        Failed = 1
    End Enum

    ''' <summary>
    ''' A tag as the reader reported it: its EPC (the words after the PC word), the data read with
    ''' it (the TID, when the inventory read one) and the signal strength.
    ''' </summary>
    Public Class RFIDTag
        Private ReadOnly mEPC() As UShort
        Private ReadOnly mTagData() As UShort
        Private ReadOnly mRSSI As SByte
        Private mEPCData As EPCEncoding
        Private mParsed As Boolean

        Friend Sub New(ByVal EPC() As UShort, ByVal TagData() As UShort, ByVal RSSI As SByte)
            mEPC = EPC
            mTagData = If(TagData, New UShort() {})
            mRSSI = RSSI
        End Sub

        ''' <summary>The EPC parsed into its encoding; Nothing when no encoding knows it.</summary>
        Public ReadOnly Property EPCData As EPCEncoding
            Get
                If Not mParsed Then
                    EPCEncodingFactory.TryParse(FullEPCHexString, mEPCData)
                    mParsed = True
                End If
                Return mEPCData
            End Get
        End Property

        Public ReadOnly Property FullEPCHexString As String
            Get
                Return HexOf(mEPC)
            End Get
        End Property

        Public ReadOnly Property TagData As UShort()
            Get
                Return mTagData
            End Get
        End Property

        ''' <summary>The tag data as 4 hex digits a word, no separator (the key M5eControl files tags under).</summary>
        Public ReadOnly Property TagDataHexString As String
            Get
                Return HexOf(mTagData)
            End Get
        End Property

        Public ReadOnly Property TagDataBytes As Byte()
            Get
                Return mTagData.SelectMany(Function(w) New Byte() {CByte(w >> 8), CByte(w And &HFF)}).ToArray()
            End Get
        End Property

        ''' <summary>The tag data's length in bits.</summary>
        Public ReadOnly Property TagDataLength As UShort
            Get
                Return CUShort(mTagData.Length * 16)
            End Get
        End Property

        Public ReadOnly Property RSSI As SByte
            Get
                Return mRSSI
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("EPC:{0} TID:{1} RSSI:{2}", FullEPCHexString, TagDataHexString, mRSSI)
        End Function

        Friend Function WithoutData() As RFIDTag
            Return New RFIDTag(mEPC, Nothing, mRSSI)
        End Function

        Friend Shared Function HexOf(ByVal Words() As UShort) As String
            Return String.Concat(Words.Select(Function(w) w.ToString("X4")))
        End Function
    End Class
End Namespace
