' Finds this assembly's folder from its CodeBase URI, unescaping the path so that sequences such
' as %20 become literal characters.
Imports System.IO
Imports System.Reflection

Public Module modFilePathHelper

    Public ReadOnly Property AssemblyDirectory() As String
        Get
            Dim codeBase = Assembly.GetExecutingAssembly().CodeBase
            Dim codeBaseUri As UriBuilder = New UriBuilder(codeBase)
            Dim localPath = Uri.UnescapeDataString(codeBaseUri.Path)
            Return Path.GetDirectoryName(localPath)
        End Get
    End Property

End Module
