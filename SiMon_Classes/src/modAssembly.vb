' Reads location and version data of assemblies through reflection. GetAssemblyPath and the
' parameterless GetAssemblyVersion start from the executing assembly. GetSimonAssemblyVersion
' takes the assembly that defines modAssembly and passes it to the overload that reads the version
' of any given assembly.
Imports System.IO
Imports System.Reflection

Public Module modAssembly

    Public Property AssemblyAnchor As Integer
    Public Function GetAssemblyPath() As String

        Dim executingAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim aFullPath As String = executingAssembly.Location
        ' Location is the full file path of the loaded assembly, and only its folder is returned.
        Dim aCurrentPath As String = Path.GetDirectoryName(aFullPath)

        Return aCurrentPath
    End Function

    Public Function GetAssemblyVersion() As Version
        Dim executingAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim execName As AssemblyName = executingAssembly.GetName
        Return execName.Version
    End Function

    Public Function GetAssemblyVersion(assembly As Assembly) As Version
        Dim execName As AssemblyName = assembly.GetName
        Return execName.Version
    End Function

    Public Function GetSimonAssemblyVersion() As Version
        Dim assembly As Assembly = GetType(modAssembly).Assembly
        Return GetAssemblyVersion(assembly)
    End Function

End Module
