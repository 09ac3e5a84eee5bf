' Legacy station reply that stands apart from CoreMessage, using a Boolean IsError and a plain
' message instead of an ErrorCode. One constructor builds a success reply with station details,
' one builds an error reply, and one converts a StationReply_v2 for callers of the older format.
Imports System.Runtime.Serialization
<DataContract()> _
Public Class StationReply

    <DataMember(EmitDefaultValue:=True, IsRequired:=True, Order:=0)>
    Public CurrentTime As DateTime
    <DataMember(IsRequired:=True, Order:=1)>
    Public IsError As Boolean
    <DataMember(IsRequired:=True, Order:=2)>
    Public ErrorMsg As String
    <DataMember(IsRequired:=True, Order:=3)>
    Public StationName As String
    <DataMember(IsRequired:=True, Order:=4)>
    Public StationDescription As String
    <DataMember(IsRequired:=True, Order:=5)>
    Public StationIPAddress As String
    <DataMember(IsRequired:=True, Order:=6)>
    Public StationAlias As String 'Unique station name for locally defined lane purposes

    Public Sub New()
        Me.IsError = False
        Me.ErrorMsg = Nothing
        Me.CurrentTime = Date.Now
    End Sub

    ''' <summary>
    ''' Marks the reply as failed and clears every station field, so only the message is left to
    ''' report.
    ''' </summary>
    Public Sub New(ByVal ErrorMsg As String)
        Me.New()
        Me.IsError = True
        Me.ErrorMsg = ErrorMsg
        Me.StationName = Nothing
        Me.StationDescription = Nothing
        Me.StationIPAddress = Nothing
        Me.StationAlias = Nothing
    End Sub

    Public Sub New(ByVal StationName As String, ByVal StationDescription As String, ByVal StationIPAddress As String, ByVal StationAlias As String)
        Me.New()
        Me.IsError = False
        Me.ErrorMsg = Nothing
        Me.StationName = StationName
        Me.StationDescription = StationDescription
        Me.StationIPAddress = StationIPAddress
        Me.StationAlias = StationAlias
    End Sub

    ''' <summary>
    ''' Carries over only the error state: any non-Success ErrCode becomes IsError True, the station
    ''' fields stay Nothing, and CurrentTime is the time of conversion, not the v2 reply's time.
    ''' </summary>
    Public Sub New(ByVal reply_v2 As StationReply_v2)
        Me.New()
        Me.IsError = reply_v2.IsError
        Me.ErrorMsg = reply_v2.ErrMsg
    End Sub

    Public Overrides Function ToString() As String
        Dim StrRet As String
        ' On error only the message is shown, for example "****ERROR**** timeout", and the station
        ' fields are ignored.
        If Me.IsError Then
            StrRet = "****ERROR**** " & Me.ErrorMsg
        Else
            StrRet = String.Format("Name({0}), Desc({1}), IP({2}), Alias({3})", Me.StationName, Me.StationDescription, Me.StationIPAddress, Me.StationAlias)
        End If

        Return StrRet
    End Function

End Class
