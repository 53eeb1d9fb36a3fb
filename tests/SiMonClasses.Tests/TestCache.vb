Imports Castle.DynamicProxy

''' <summary>
''' clsCacheBase is MustInherit and its concrete cache (IxvaNor.Library's Cache) lives in another part, so the tests
''' run the base class's own code through a runtime proxy; its MustOverride members throw if called.
''' </summary>
Friend Module TestCache

    Private ReadOnly _Generator As New ProxyGenerator()

    Friend Function NewCache() As clsCacheBase
        Return _Generator.CreateClassProxy(Of clsCacheBase)()
    End Function

    Friend Function NewTempFolder() As String
        Return Directory.CreateTempSubdirectory("simonclasses-tests").FullName
    End Function

    Friend Function IntegerDK(sName As String, value As String) As clsDataKonfig
        Dim dk As New clsDataKonfig With {.sName = sName, .valuetyp = clsDataKonfig.DataKonfigTyp._Integer}
        dk.LastValue = value
        Return dk
    End Function

End Module
