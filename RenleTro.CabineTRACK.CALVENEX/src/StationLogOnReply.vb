Imports System.Runtime.Serialization

<DataContract()> _
Public Class StationLogOnReply
    Inherits CoreMessage

    ''' <summary>
    ''' These Order values apply after the CoreMessage members, which serialize first.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)> Public Name As String
    <DataMember(IsRequired:=True, Order:=1)> Public Description As String
    <DataMember(IsRequired:=True, Order:=2)> Public IPAddress As String
    <DataMember(IsRequired:=True, Order:=3)> Public StationAlias As String 'Unique station name for locally defined lane purposes
    <DataMember(Order:=4)> Public StationId As Integer 'Global DB station ID
    ''' <summary>
    ''' Not IsRequired, so a missing element deserializes as 0.
    ''' </summary>
    <DataMember(Order:=5)> Public PlantCode As Integer 'CRC and Discount only value.  PlantCode that this station logged on too.

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' For error replies. The station fields stay Nothing.
    ''' </summary>
    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

End Class
