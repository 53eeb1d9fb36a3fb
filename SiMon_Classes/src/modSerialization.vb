Option Explicit On
Option Infer Off
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Public Module modSerialization

    ''' <summary>
    ''' Takes any serializable object and returns the
    ''' Xml document as a string.
    ''' </summary>
    Public Function Serialize(Of T)(value As T) As String

        Dim result As String = ""

        ' Nothing gives an empty string, and so does a logged serialization failure.
        If value Is Nothing Then
            Return String.Empty
        End If

        Try

            ' Serializes against the declared type T. A derived instance of a type the serializer
            ' does not know fails, and "" is returned.
            Dim serializer As New XmlSerializer(GetType(T))

            Dim stringWriter As New StringWriter()

            'https://www.technical-recipes.com/2015/serializing-objects-as-xml-in-c/
            Using xmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(stringWriter)
                serializer.Serialize(xmlWriter, value)

                serializer = Nothing

                Return stringWriter.ToString()
            End Using

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return result

    End Function


    Public Function Deserialize(Of T)(value As String) As T

        ' On any failure the default of T is returned, which is Nothing for reference types.
        Dim result As T = Nothing

        Try

            Dim serializer As New XmlSerializer(GetType(T))

            ' Nothing or empty input gives an empty stream, which fails in the reader and returns
            ' the default of T.
            Using xmlReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(GenerateStreamFromString(value))
                result = CType(serializer.Deserialize(xmlReader), T)
            End Using

            serializer = Nothing

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Generates a stream for a string. It should be properly closed. Use "Using stream As IO.Stream = modSerialization.GenerateStreamFromString(text)".
    ''' https://stackoverflow.com/a/1879470
    ''' </summary>
    Public Function GenerateStreamFromString(s As String) As Stream

        Try

            Dim resultStream As New MemoryStream()
            ' Encoding.Unicode writes a UTF-16 byte order mark first, so the reader detects the
            ' encoding.
            Dim writer As New StreamWriter(resultStream, Encoding.Unicode)
            writer.Write(s)
            writer.Flush()
            'It's likely that the next operation on the stream will be a read (which expects its input to be read from the start of a stream).
            resultStream.Position = 0
            ' The writer is not disposed because disposing a StreamWriter closes the stream it
            ' wraps.
            writer = Nothing
            Return resultStream

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return Nothing

    End Function

End Module
