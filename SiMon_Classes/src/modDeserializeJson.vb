' Generic wrapper that turns a JSON string into TOut through Json.NET's JsonConvert.
Imports Newtonsoft.Json

Public Module modDeserializeJson

    Public Function DeserializeJson(Of TOut)(ByVal value As String) As TOut
        Return JsonConvert.DeserializeObject(Of TOut)(value)
    End Function

End Module
