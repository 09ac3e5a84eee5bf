Imports System.IO
Imports System.Xml.Serialization

Namespace Utility

    ''' <summary>XML (de)serialisation of objects with XmlSerializer.</summary>
    Public NotInheritable Class XmlHelper
        ''' <summary>
        ''' Builds the serializer for the object's runtime type, not its declared type, so a
        ''' subclass's public members are written too and the root element names the actual class.
        ''' Obj must not be Nothing, since GetType is called on it.
        ''' </summary>
        Public Shared Function XmlSerialize(ByVal Obj As Object) As String
            Using sw As New StringWriter()
                Dim xs As New XmlSerializer(Obj.GetType())
                xs.Serialize(sw, Obj)
                Return sw.ToString()
            End Using
        End Function

        ''' <summary>
        ''' For a type known only at run time, the caller gets an Object back and must cast it to
        ''' ObjType.
        ''' </summary>
        Public Shared Function XmlDeserialize(ByVal XmlText As String, ByVal ObjType As Type) As Object
            Using sr As New StringReader(XmlText)
                Return New XmlSerializer(ObjType).Deserialize(sr)
            End Using
        End Function

        Public Shared Function XmlDeserialize(Of T)(ByVal Reader As TextReader) As T
            Return CType(New XmlSerializer(GetType(T)).Deserialize(Reader), T)
        End Function

        ''' <summary>
        ''' Wraps the text in a StringReader and hands it to the TextReader overload, so string and
        ''' reader input take the same path; the reader is disposed once deserialisation returns.
        ''' </summary>
        Public Shared Function XmlDeserialize(Of T)(ByVal XmlText As String) As T
            Using sr As New StringReader(XmlText)
                Return XmlDeserialize(Of T)(sr)
            End Using
        End Function

        ''' <summary>The name of the object's class, without its namespace.</summary>
        Public Shared Function GetClassName(ByVal Obj As Object) As String
            Return Obj.GetType().Name
        End Function
    End Class

End Namespace
