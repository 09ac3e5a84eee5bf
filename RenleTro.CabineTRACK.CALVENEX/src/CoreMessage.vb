' Common base for the newer service replies: each carries a timestamp, an ErrorCode and a message,
' and Success means no error. Constructors stamp the current time, and helpers let a reply be
' marked failed or reset after creation.
Imports System.Runtime.Serialization


<DataContract()> _
Public MustInherit Class CoreMessage
    <DataMember(IsRequired:=True, Order:=0)> Public CurrentTime As DateTime
    <DataMember(IsRequired:=True, Order:=1)> Public ErrCode As ErrorCode
    <DataMember(IsRequired:=True, Order:=2)> Public ErrMsg As String

    Public Sub New()
        Me.CurrentTime = DateTime.Now
        Me.ErrCode = ErrorCode.Success
        Me.ErrMsg = Nothing
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        Me.New()
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Copies the source's timestamp instead of stamping a new one.
    ''' </summary>
    Public Sub New(ByVal Msg As CoreMessage)
        Me.CurrentTime = Msg.CurrentTime
        Me.ErrCode = Msg.ErrCode
        Me.ErrMsg = Msg.ErrMsg
    End Sub

    Public Sub SetError(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Unlike SetError, this also refreshes CurrentTime, and it leaves ErrMsg as an empty string
    ''' rather than Nothing.
    ''' </summary>
    Public Sub ClearError()
        Me.CurrentTime = Date.Now
        Me.ErrCode = ErrorCode.Success
        Me.ErrMsg = ""
    End Sub

    Public ReadOnly Property IsError() As Boolean
        Get
            Return (Me.ErrCode <> ErrorCode.Success)
        End Get
    End Property

    Public ReadOnly Property IsTxError() As Boolean
        Get
            ' Relies on ErrorCode ordering: any code numerically at or beyond ServerTimeoutError
            ' counts as a transport error, so new codes must be placed with that in mind.
            Return (Me.ErrCode >= ErrorCode.ServerTimeoutError)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("ErrCode({0}), MSG({1})", Me.ErrCode.ToString, Me.ErrMsg)
    End Function

End Class
