' Minimal CoreMessage reply for the status and tag calls, adding no fields of its own.
Imports System.Runtime.Serialization

<DataContract()> _
Public Class StationReply_v2
    Inherits CoreMessage

    ''' <summary>
    ''' The implicit base constructor already stamps the time and sets Success; this stamps
    ''' CurrentTime again.
    ''' </summary>
    Public Sub New()
        Me.CurrentTime = Date.Now
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrorMsg As String)
        Me.New()
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrorMsg
    End Sub

    ''' <summary>
    ''' An error prints as the ERROR marker plus the message; success falls back to the base ErrCode
    ''' and MSG format.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim StrRet As String
        If Me.IsError Then
            StrRet = "****ERROR**** " & Me.ErrMsg
        Else
            StrRet = MyBase.ToString
        End If

        Return StrRet
    End Function

End Class
