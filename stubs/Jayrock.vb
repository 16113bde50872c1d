' Stand-in for Jayrock's JSON writer, which no package serves here:
' the members that the project calls, handing on to Newtonsoft.Json's JsonTextWriter.
Namespace Jayrock.Json

    Public Class JsonTextWriter
        Private ReadOnly text As New IO.StringWriter
        Private ReadOnly writer As Newtonsoft.Json.JsonTextWriter

        Public Sub New()
            writer = New Newtonsoft.Json.JsonTextWriter(text)
        End Sub

        Public Sub WriteStartArray()
            writer.WriteStartArray()
        End Sub

        Public Sub WriteString(ByVal value As String)
            writer.WriteValue(value)
        End Sub

        Public Sub WriteEndArray()
            writer.WriteEndArray()
        End Sub

        Public Overrides Function ToString() As String
            writer.Flush()
            Return text.ToString()
        End Function
    End Class

End Namespace
