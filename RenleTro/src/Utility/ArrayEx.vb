Imports System.Runtime.CompilerServices

Namespace Utility

    ''' <summary>Array helpers that the reader code (M5eControl, TagRecord) calls.</summary>
    Public Module ArrayEx

        ''' <summary>Length elements of Source from Start on, in a new array.</summary>
        Public Function GetSubset(Of T)(ByVal Source As T(), ByVal Start As Integer, ByVal Length As Integer) As T()
            Dim Subset(Length - 1) As T
            Array.Copy(Source, Start, Subset, 0, Length)
            Return Subset
        End Function

        ''' <summary>A copy of Source (Nothing stays Nothing), so the caller's buffer is not kept.</summary>
        Public Function Clone(Of T)(ByVal Source As T()) As T()
            If Source Is Nothing Then Return Nothing
            Return DirectCast(Source.Clone(), T())
        End Function

        ''' <summary>The elements formatted with Format ("" for the plain form), joined by Separator.</summary>
        Public Function AsString(Of T As IFormattable)(ByVal Source As T(), ByVal Separator As String, ByVal Format As String) As String
            Return String.Join(Separator, Source.Select(Function(x) x.ToString(If(Format = "", Nothing, Format), Nothing)))
        End Function

    End Module

    Public Module ArrayExtensions

        ''' <summary>
        ''' The elements formatted (4 hex digits a word by default), joined by Separator: a TID's words
        ''' with Separator "" give the same text as the reader's tag data hex string.
        ''' </summary>
        <Extension()>
        Public Function AsString(Of T As IFormattable)(ByVal Source As T(), Optional ByVal Format As String = "X4", Optional ByVal Separator As String = ", ") As String
            Return ArrayEx.AsString(Source, Separator, Format)
        End Function

    End Module

    ''' <summary>Collects values as bytes, most significant byte first (the order of the tag's memory words).</summary>
    Public Class ByteWriter
        Private ReadOnly mData As New List(Of Byte)

        Public Sub Write(ByVal Words As UShort())
            For Each w As UShort In Words
                mData.Add(CByte(w >> 8))
                mData.Add(CByte(w And &HFFUS))
            Next
        End Sub

        Public ReadOnly Property Data As Byte()
            Get
                Return mData.ToArray()
            End Get
        End Property
    End Class

End Namespace
