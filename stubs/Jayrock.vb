' Stand-in for the Jayrock.Json library, which no registry here serves: the writer
' members that the project calls, handed on to System.Text.Json.
Imports System.IO
Imports System.Text.Encodings.Web
Imports System.Text.Json

Namespace Jayrock.Json

    Public Class JsonTextWriter
        Private ReadOnly mStream As New MemoryStream()
        Private ReadOnly mWriter As New Utf8JsonWriter(mStream, New JsonWriterOptions() With {.Encoder = JavaScriptEncoder.UnsafeRelaxedJsonEscaping})

        Public Sub WriteStartArray()
            mWriter.WriteStartArray()
        End Sub

        Public Sub WriteString(ByVal value As String)
            mWriter.WriteStringValue(value)
        End Sub

        Public Sub WriteEndArray()
            mWriter.WriteEndArray()
        End Sub

        Public Overrides Function ToString() As String
            mWriter.Flush()
            Return Text.Encoding.UTF8.GetString(mStream.ToArray())
        End Function
    End Class

End Namespace
