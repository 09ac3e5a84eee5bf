' Serves as the abstract base for host messages exchanged as XML, with reading and writing
' delegated to XmlHelper. Each subclass writes itself through XmlSerialize. The base class
' supplies a cached message name and both typed and untyped deserialization. Untyped reading tries
' each type in ConcreteMessageTypes in array order and returns the first one that parses. The Try
' variants turn exceptions into Nothing.
Imports RenleTro.Utility
Imports System.IO
Imports System.Runtime.Serialization

<Serializable(), DataContract(), DebuggerDisplay("{ToString(),nq}")> _
Public MustInherit Class HostMessage

#Region " Constructors "

    Protected Sub New()
        'Just a helper abstract class for other Host messages
    End Sub

#End Region

#Region " Members "

    ''' <summary>
    ''' Lists the candidates for untyped deserialization. A message subclass that is not listed here
    ''' is never produced by XmlDeserialize(XmlText).
    ''' </summary>
    Protected Shared ReadOnly ConcreteMessageTypes() As Type = New Type() _
    {
      GetType(TagObservation)
    }

#End Region

#Region " Properties "

    Public ReadOnly Property MessageName() As String
        Get
            ' A Static local in an instance property is kept per instance, so the class name is
            ' looked up on the first read only.
            Static _MessageName As String = Nothing

            If _MessageName Is Nothing Then
                _MessageName = RenleTro.Utility.XmlHelper.GetClassName(Me)
            End If

            Return _MessageName

        End Get
    End Property


#End Region

#Region " Methods "

    Public Overrides Function ToString() As String

        Return Me.MessageName

    End Function

#Region " Xml Serialization/Deserialization "

    Public MustOverride Function XmlSerialize() As String

    Public Shared Function XmlDeserialize(Of TObj As {HostMessage, New})( _
        ByVal XmlString As String) As TObj

        Return RenleTro.Utility.XmlHelper.XmlDeserialize(Of TObj)(New StringReader(XmlString))

    End Function

    ''' <summary>
    ''' Returns Nothing for any failure, including malformed XML or a type mismatch.
    ''' </summary>
    Public Shared Function TryXmlDeserialize(Of TObj As {HostMessage, New})( _
        ByVal XmlString As String) As TObj

        Try
            Return XmlDeserialize(Of TObj)(XmlString)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Shared Function XmlDeserialize(ByVal XmlText As String) As HostMessage

        ' Any exception from one candidate moves on to the next. If none of them parses, the
        ' result is Nothing.
        For Each ConcreteMessageType In ConcreteMessageTypes
            Try
                Return RenleTro.Utility.XmlHelper.XmlDeserialize( _
                    XmlText, _
                    ConcreteMessageType _
                )
            Catch
                Continue For
            End Try
        Next

        Return Nothing

    End Function

    Public Shared Function TryXmlDeserialize(ByVal XmlText As String) As HostMessage

        Try
            Return XmlDeserialize(XmlText)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

#End Region

End Class
