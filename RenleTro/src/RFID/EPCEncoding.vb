Imports System.Globalization

Namespace RFID.EPCglobal.TDS

    ''' <summary>
    ''' Thrown when a value does not fit its field of an encoding.
    ''' </summary>
    Public Class EPCFieldInvalidException
        Inherits Exception
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    ''' <summary>
    ''' The EPC of a tag as the EPC bank holds it from word 2 on: 16-bit words, bit 0 being the most
    ''' significant bit of word 0 (the first bit of the 8-bit header).
    ''' </summary>
    Public MustInherit Class EPCMemory
        Protected mWords As UShort()

        Protected Sub New(ByVal Words As UShort())
            mWords = CType(Words.Clone(), UShort())
        End Sub

        ''' <summary>An object of the same class with its own copy of the words.</summary>
        Friend Function Copy() As EPCMemory
            Dim Result As EPCMemory = DirectCast(MemberwiseClone(), EPCMemory)
            Result.mWords = CType(mWords.Clone(), UShort())
            Return Result
        End Function

        ''' <summary>
        ''' The PC word (EPC length in words in bits 15-11, the other PC bits 0) followed by the EPC
        ''' words: what goes to EPC bank word 1 on. 7 words for a 96-bit EPC, 9 for a 128-bit one.
        ''' </summary>
        Public Function GetFullData() As UShort()
            Dim Data(mWords.Length) As UShort
            Data(0) = CUShort(mWords.Length << 11)
            Array.Copy(mWords, 0, Data, 1, mWords.Length)
            Return Data
        End Function

        ''' <summary>
        ''' Orders by EPC length, then word by word. Nothing comes first; 0 means the same bits.
        ''' </summary>
        Public Shared Function Compare(ByVal A As EPCMemory, ByVal B As EPCMemory) As Integer
            If A Is B Then Return 0
            If A Is Nothing Then Return -1
            If B Is Nothing Then Return 1
            Dim Diff As Integer = A.mWords.Length.CompareTo(B.mWords.Length)
            Dim i As Integer = 0
            While Diff = 0 AndAlso i < A.mWords.Length
                Diff = A.mWords(i).CompareTo(B.mWords(i))
                i += 1
            End While
            Return Diff
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is EPCMemory AndAlso Compare(Me, DirectCast(obj, EPCMemory)) = 0
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim Hash As Integer = mWords.Length
            For Each w As UShort In mWords
                Hash = (Hash << 5) Xor (Hash >> 27) Xor w
            Next
            Return Hash
        End Function

        ''' <summary>
        ''' The Count bits (at most 64) from bit Start, as an unsigned number.
        ''' </summary>
        Protected Function GetBits(ByVal Start As Integer, ByVal Count As Integer) As ULong
            Dim Value As ULong = 0
            For i As Integer = Start To Start + Count - 1
                Value = (Value << 1) Or CULng((mWords(i \ 16) >> (15 - i Mod 16)) And 1)
            Next
            Return Value
        End Function

        ''' <summary>
        ''' Writes Value into the Count bits from bit Start; a value wider than the field throws
        ''' EPCFieldInvalidException naming Field, and the tag is left as it was.
        ''' </summary>
        Protected Sub SetBits(ByVal Start As Integer, ByVal Count As Integer, ByVal Value As ULong, ByVal Field As String)
            If Count < 64 AndAlso (Value >> Count) <> 0 Then
                Throw New EPCFieldInvalidException(String.Format("{0} {1} does not fit in {2} bits.", Field, Value, Count))
            End If
            For i As Integer = Start + Count - 1 To Start Step -1
                Dim Mask As UShort = CUShort(1 << (15 - i Mod 16))
                If (Value And 1UL) <> 0 Then
                    mWords(i \ 16) = mWords(i \ 16) Or Mask
                Else
                    mWords(i \ 16) = mWords(i \ 16) And Not Mask
                End If
                Value >>= 1
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The base of every tag encoding. The first 8 bits are the header, which tells the encodings
    ''' apart and fixes the length (EPCEncodingFactory keeps the registry). Subclasses keep all
    ''' their data in the EPC words, so a copy of the words is a copy of the tag.
    ''' Text fields hold 3 characters per word in base 40 (first character most significant):
    ''' 0 = end/padding, 1-26 = A-Z, 27-36 = 0-9, 37 = "-", 38 = "/", 39 = ".".
    ''' </summary>
    Public MustInherit Class EPCEncoding
        Inherits EPCMemory

        Private Const TextChars As String = " ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-/."

        ''' <summary>
        ''' A new encoding of Bits bits, all 0 but the header.
        ''' </summary>
        Protected Sub New(ByVal Header As Byte, ByVal Bits As Integer)
            MyBase.New(New UShort(Bits \ 16 - 1) {})
            SetBits(0, 8, Header, "Header")
        End Sub

        ''' <summary>
        ''' An encoding from the words of a tag. Every field is decoded once here, so words that hold
        ''' no valid value throw EPCFieldInvalidException now rather than on a later read.
        ''' </summary>
        Protected Sub New(ByVal Words As UShort())
            MyBase.New(Words)
            FieldValues()
        End Sub

        ''' <summary>The scheme name in the tag URI.</summary>
        Protected MustOverride ReadOnly Property Scheme As String

        ''' <summary>The decoded fields in layout order, as the URI and the encoding string show them.</summary>
        Protected MustOverride Function FieldValues() As Object()

        ''' <summary>
        ''' The whole EPC in hex, 4 upper-case digits per word (24 digits for 96 bits, 32 for 128).
        ''' EPCEncodingFactory.TryParse reads it back.
        ''' </summary>
        Public Function GetHexStringFull() As String
            Return String.Concat(mWords.Select(Function(w) w.ToString("X4", CultureInfo.InvariantCulture)))
        End Function

        ''' <summary>"urn:epc:tag:scheme:field.field...", the fields in layout order.</summary>
        Public Function GetTagUriString() As String
            Return "urn:epc:tag:" & Scheme & ":" & String.Join(".", FieldValues())
        End Function

        ''' <summary>The decoded fields separated by spaces.</summary>
        Public Function GetEncodingString() As String
            Return String.Join(" ", FieldValues())
        End Function

        ''' <summary>
        ''' The header in bits 55-48 and the last 48 bits of the EPC below it. For the item tags those
        ''' 48 bits are the identity fields, which a recode never changes, so the id follows a tag
        ''' through its recodes.
        ''' </summary>
        Public ReadOnly Property UniqueId As ULong
            Get
                Return (GetBits(0, 8) << 48) Or GetBits(mWords.Length * 16 - 48, 48)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return GetTagUriString()
        End Function

        ''' <summary>The text in Count words from word First, up to the first padding character.</summary>
        Protected Function GetText(ByVal First As Integer, ByVal Count As Integer) As String
            Dim Text As New Text.StringBuilder
            For w As Integer = First To First + Count - 1
                Dim v As Integer = mWords(w)
                If v >= 64000 Then Throw New EPCFieldInvalidException(String.Format("Word {0} holds no text.", w))
                Text.Append(TextChars(v \ 1600)).Append(TextChars(v \ 40 Mod 40)).Append(TextChars(v Mod 40))
            Next
            Dim s As String = Text.ToString()
            Dim Pad As Integer = s.IndexOf(" "c)
            Return If(Pad < 0, s, s.Substring(0, Pad))
        End Function

        ''' <summary>
        ''' Writes Value into Count words from word First. More than 3 characters a word, or a
        ''' character outside A-Z, 0-9, "-", "/", ".", throws EPCFieldInvalidException and changes nothing.
        ''' </summary>
        Protected Sub SetText(ByVal First As Integer, ByVal Count As Integer, ByVal Value As String, ByVal Field As String)
            If Value Is Nothing Then Value = ""
            If Value.Length > Count * 3 Then
                Throw New EPCFieldInvalidException(String.Format("{0} ""{1}"" is longer than {2} characters.", Field, Value, Count * 3))
            End If
            Dim Codes(Count * 3 - 1) As Integer
            For i As Integer = 0 To Value.Length - 1
                Codes(i) = TextChars.IndexOf(Value(i))
                If Codes(i) < 1 Then
                    Throw New EPCFieldInvalidException(String.Format("{0} ""{1}"" holds a character other than A-Z, 0-9, -, /, .", Field, Value))
                End If
            Next
            For w As Integer = 0 To Count - 1
                mWords(First + w) = CUShort(Codes(3 * w) * 1600 + Codes(3 * w + 1) * 40 + Codes(3 * w + 2))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The registry of encodings by header, filled by each encoding factory's Register.
    ''' </summary>
    Public NotInheritable Class EPCEncodingFactory
        Private Class Entry
            Public Bits As Integer
            Public Maker As Func(Of UShort(), EPCEncoding)
        End Class

        Private Shared ReadOnly mEntries As New Dictionary(Of Byte, Entry)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Registers the encoding for Header: its length in bits and how it is made from EPC words.
        ''' Registering a header again replaces the earlier entry.
        ''' </summary>
        Public Shared Sub Register(ByVal Header As Byte, ByVal Bits As Integer, ByVal Maker As Func(Of UShort(), EPCEncoding))
            SyncLock mEntries
                mEntries(Header) = New Entry With {.Bits = Bits, .Maker = Maker}
            End SyncLock
        End Sub

        ''' <summary>
        ''' A new encoding of the same class and bits as Tag (a copy that shares nothing with it), or
        ''' Nothing for Nothing.
        ''' </summary>
        Public Shared Function Create(ByVal Tag As EPCMemory) As EPCEncoding
            If Tag Is Nothing Then Return Nothing
            Return DirectCast(Tag.Copy(), EPCEncoding)
        End Function

        ''' <summary>
        ''' Parses EPC hex (as GetHexStringFull gives it; upper or lower case, surrounding blanks
        ''' ignored) into the encoding its header is registered for. Words past the encoding's length
        ''' may follow if they are 0 (null padding). False, with Encoding Nothing, for anything else:
        ''' Nothing, not whole words of hex, an unregistered header, too few words, non-zero padding,
        ''' or fields that hold no valid value.
        ''' </summary>
        Public Shared Function TryParse(ByVal Hex As String, ByRef Encoding As EPCEncoding) As Boolean
            Encoding = Nothing
            If Hex Is Nothing Then Return False
            Hex = Hex.Trim()
            If Hex.Length = 0 OrElse Hex.Length Mod 4 <> 0 Then Return False
            Dim Words(Hex.Length \ 4 - 1) As UShort
            For i As Integer = 0 To Words.Length - 1
                If Not UShort.TryParse(Hex.Substring(i * 4, 4), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, Words(i)) Then Return False
            Next
            Try
                Encoding = Make(Words)
            Catch ex As EPCFieldInvalidException
                Encoding = Nothing
            End Try
            Return Encoding IsNot Nothing
        End Function

        Private Shared Function Make(ByVal Words As UShort()) As EPCEncoding
            Dim Found As Entry = Nothing
            SyncLock mEntries
                If Words.Length = 0 OrElse Not mEntries.TryGetValue(CByte(Words(0) >> 8), Found) Then Return Nothing
            End SyncLock
            Dim Count As Integer = Found.Bits \ 16
            If Words.Length < Count OrElse Words.Skip(Count).Any(Function(w) w <> 0) Then Return Nothing
            Return Found.Maker(Words.Take(Count).ToArray())
        End Function
    End Class
End Namespace
