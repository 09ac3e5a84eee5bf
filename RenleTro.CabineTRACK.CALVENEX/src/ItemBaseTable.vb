' Data contracts for bulk reference data: a table of item base records, and a CoreMessage reply
' that holds glaze pallet records.
Imports System.Runtime.Serialization

<Serializable()>
<DataContract()>
Public Class ItemBaseTable

    <DataMember(IsRequired:=True, Order:=0)> Public ItemBaseMasterList As List(Of RFIDItemBaseRecord)

    Public Sub New()
        Me.ItemBaseMasterList = New List(Of RFIDItemBaseRecord)
    End Sub

End Class

<Serializable()>
<DataContract()>
 Public Class GlazePalletListResponse
    Inherits CoreMessage

    <DataMember()> Public GlazePalletList As List(Of GlazePalletItemRecord)

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
        GlazePalletList = New List(Of GlazePalletItemRecord)
    End Sub

    Public Sub New()
        ' Only instances built in code get this empty list; the serializer skips constructors, so
        ' a deserialized reply holds whatever the payload carries.
        GlazePalletList = New List(Of GlazePalletItemRecord)     'Must always initialize
    End Sub

End Class
