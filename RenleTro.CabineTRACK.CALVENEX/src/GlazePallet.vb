' Holds a pallet of glaze items that is serialized through data contracts. GlazePallet carries a
' pallet ID, a list of pallet item records, a list of glaze item records and mode flags. Its
' lookups scan those lists in order and return the first matching record or Nothing, and the
' Contains methods wrap the lookups as booleans. GlazePalletItemRecord compares a scanned count
' with its required quantity. Both record types render as text joined with the TextPipe resource.
Imports System.Runtime.Serialization

<Serializable(), DataContract()> _
Public Class GlazePallet

    <DataMember()> _
    Public PalletID As String
    <DataMember()> _
    Public PalletItems As List(Of GlazePalletItemRecord)
    <DataMember()> _
    Public GlazeItems As List(Of GlazeItemRecord)
    <DataMember()> _
    Public IsSAPMode As Boolean
    <DataMember()> _
    Public ColorCode As String
    <DataMember()> _
    Public IsUnrecode As Boolean

    ''' <summary>
    ''' Both a null list and an empty list count as not a pallet, so the pallet lookups below return
    ''' Nothing instead of throwing.
    ''' </summary>
    Public ReadOnly Property IsPallet As Boolean
        Get
            Return Me.PalletItems IsNot Nothing AndAlso Me.PalletItems.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' No separate field backs this, so setting IsSAPMode decides both modes.
    ''' </summary>
    Public ReadOnly Property IsGlazeMode As Boolean
        Get
            Return Not Me.IsSAPMode
        End Get
    End Property

    ''' <summary>
    ''' Returns the first glaze item whose ComponentItemBase matches, so with duplicates the earlier
    ''' item wins. A null GlazeItems list gives Nothing.
    ''' </summary>
    Function GetItemByComponentItemBase(ByVal ItemBase As String) As GlazeItemRecord

        If Me.GlazeItems IsNot Nothing Then
            For Each item In Me.GlazeItems
                If item.ComponentItemBase = ItemBase Then
                    Return item
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Same scan as the component lookup, but it matches on ParentItemBase.
    ''' </summary>
    Function GetItemByParentItemBase(ByVal ItemBase As String) As GlazeItemRecord

        If Me.GlazeItems IsNot Nothing Then
            For Each item In Me.GlazeItems
                If item.ParentItemBase = ItemBase Then
                    Return item
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Checks IsPallet first, so a null or empty PalletItems list returns Nothing without looping.
    ''' </summary>
    Public Function GetGlazePalletItem(ByVal ItemBase As String) As GlazePalletItemRecord

        If Me.IsPallet Then
            For Each i In Me.PalletItems
                If i.ItemBase = ItemBase Then
                    Return i
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads only PalletItems, not the ColorCode field. Items whose Color equals the CharSpace
    ''' resource are skipped. If every item is skipped, or there are no items, the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetColorCode() As String

        If Me.IsPallet Then
            For Each i As GlazePalletItemRecord In Me.PalletItems
                If i.Color <> My.Resources.CharSpace Then
                    Return i.Color
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' True when any glaze item has this ComponentItemBase.
    ''' </summary>
    Function ContainsComponentItemBase(ByVal ItemBase) As Boolean
        Return Me.GetItemByComponentItemBase(ItemBase) IsNot Nothing
    End Function

    ''' <summary>
    ''' True when any glaze item has this ParentItemBase.
    ''' </summary>
    Function ContainsParentItemBase(ByVal ItemBase) As Boolean
        Return Me.GetItemByParentItemBase(ItemBase) IsNot Nothing
    End Function

    Public Function PalletContainsItem(ByVal ItemBase As String) As Boolean
        Return Me.GetGlazePalletItem(ItemBase) IsNot Nothing
    End Function

End Class

''' <summary>
''' Holds one line of a pallet. Order fixes the member order in the data contract, and IsRequired
''' members must be present when it is read back.
''' </summary>
<Serializable(), DataContract()> _
Public Class GlazePalletItemRecord

    <DataMember(Order:=0, IsRequired:=True)> _
    Public PalletID As String
    <DataMember(Order:=1, IsRequired:=True)> _
    Public ItemBase As String
    <DataMember(Order:=2, IsRequired:=True)> _
    Public Color As String
    <DataMember(Order:=3, IsRequired:=False)> _
    Public OrderNo As String
    <DataMember(Order:=4, IsRequired:=False)> _
    Public Quantity As Integer
    <DataMember(Order:=5, IsRequired:=True)> _
    Public ParentItemBase As String
    <DataMember(Order:=6, IsRequired:=True)> _
    Public Length As Decimal
    <DataMember(Order:=7, IsRequired:=True)> _
    Public Width As Decimal
    <DataMember(Order:=8, IsRequired:=True)> _
    Public Style As String
    <DataMember(Order:=9, IsRequired:=True)> _
    Public ProductGroup As String
    <DataMember(Order:=10, IsRequired:=False)> _
    Public ModularDetailCharacteristics As String

    <DataMember(Order:=11, IsRequired:=False)> _
    Public ProcessCode As Byte

    ''' <summary>
    ''' Has no DataMember, so it is left out of the data contract and comes back as 0 after
    ''' deserialization.
    ''' </summary>
    Public QtyScanned As Integer

    ''' <summary>
    ''' True only for a numeric OrderNo that rounds to 0, such as "000". It rounds as CInt does, so
    ''' "0.4" also counts. Null or non-numeric text gives False.
    ''' </summary>
    Public Function IsZeroOrder() As Boolean

        If IsNumeric(Me.OrderNo) Then
            Return Math.Round(CDbl(Me.OrderNo)) = 0
        End If

        Return False

    End Function

    ''' <summary>
    ''' For example, Quantity 5 with 5 or 6 scanned gives True. A Quantity of 0 counts as fulfilled
    ''' before any scan.
    ''' </summary>
    Public Function IsFulfilled() As Boolean
        Return Me.QtyScanned >= Me.Quantity
    End Function

    Public Overrides Function ToString() As String
        ' Follows the data member order but leaves out OrderNo. String.Join writes a Nothing field
        ' as empty text, so the field count stays the same.
        Return String.Join(My.Resources.TextPipe, _
                           Me.PalletID, _
                           Me.ItemBase, _
                           Me.Color, _
                           Me.Quantity.ToString(), _
                           Me.ParentItemBase, _
                           Me.Length.ToString(), _
                           Me.Width.ToString(), _
                           Me.Style, _
                           Me.ProductGroup, _
                           Me.ModularDetailCharacteristics, _
                           Me.ProcessCode.ToString()
                          )
    End Function

End Class

''' <summary>
''' Every member here is optional in the data contract.
''' </summary>
<Serializable(), DataContract()> _
Public Class GlazeItemRecord

    <DataMember(Order:=0, IsRequired:=False)> _
    Public ComponentItemBase As String
    <DataMember(Order:=1, IsRequired:=False)> _
    Public ComponentItemDescription As String
    <DataMember(Order:=2, IsRequired:=False)> _
    Public ParentItemColor As String
    <DataMember(Order:=3, IsRequired:=False)> _
    Public ParentItemBase As String
    <DataMember(Order:=4, IsRequired:=False)> _
    Public ParentItemDescription As String
    <DataMember(Order:=5, IsRequired:=False)> _
    Public Length As Decimal
    <DataMember(Order:=6, IsRequired:=False)> _
    Public Width As Decimal
    <DataMember(Order:=7, IsRequired:=False)> _
    Public Style As String
    <DataMember(Order:=8, IsRequired:=False)> _
    Public ProductGroup As String
    <DataMember(Order:=9, IsRequired:=False)> _
    Public ModularDetailCharacteristics As String
    <DataMember(Order:=10, IsRequired:=False)> _
    Public ProcessCode As Byte

    Public Overrides Function ToString() As String
        ' Joins every data member in declaration order. A Nothing field becomes an empty segment.
        Return String.Join(My.Resources.TextPipe, _
                           Me.ComponentItemBase, _
                           Me.ComponentItemDescription, _
                           Me.ParentItemColor, _
                           Me.ParentItemBase, _
                           Me.ParentItemDescription, _
                           Me.Length.ToString(), _
                           Me.Width.ToString(), _
                           Me.Style, _
                           Me.ProductGroup, _
                           Me.ModularDetailCharacteristics, _
                           Me.ProcessCode.ToString() _
                          )
    End Function

End Class
