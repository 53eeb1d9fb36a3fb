' Describes the contents of a package as plain data: a name, version and creation date, typed
' lists of named macro, template, XAML, Xamarin, Avalonia, editor-page and image entries, and a
' list of dependencies. Every entry type carries a name and an overwrite flag from a shared base,
' and the schema-like entries also carry a description and tags. The Entity region adds small
' value holders for an argument name, a shared same-type marker, and a type paired with the
' properties whose values differ.
#Region "clsPaketbeschreibung Paketmanagement Option Strict On"
Public Class clsPaketBeschreibung
    Public Property PaketName As String
    Public Property Version As String
    Public Property CreationDate As DateTime
    ''' <summary>
    ''' Each list property starts as its own empty list, so a new description can be filled with Add
    ''' without null checks.
    ''' </summary>
    Public Property Macros As New List(Of PMmacroEntry)
    Public Property MacroTemplates As New List(Of PMmacroTemplateEntry)
    Public Property allgMacroCode As New List(Of PMallgMacroCodeEntry)
    Public Property XAMLS As New List(Of PMxamlEntry)
    Public Property XAMLstyles As New List(Of PMxamlStyleEntry)
    Public Property XAMARIN As New List(Of PMxamarinEntry)
    Public Property XAMARINstyles As New List(Of PMxamarinStyleEntry)
    ''' <summary>
    ''' Dies sind die AXAML-Objekte aus Avalonia
    ''' </summary>
    ''' <returns></returns>
    Public Property AvaloniaXamls As New List(Of PMAvaloniaSchemaEntry)
    Public Property AvaloniaStyles As New List(Of PMAvaloniaStyleEntry)
    Public Property AvaloniaResources As New List(Of PMAvaloniaResourceEntry)
    Public Property MacroEditorPages As New List(Of PMmacroEditorPageEntry)
    Public Property Images As New List(Of PMimageEntry)
    Public Property dependencies As New List(Of PMdependencyEntry)
End Class
Public Class PMdependencyEntry
    Public Property package As String = ""
    Public Property version As String = ""
    ''' <summary>
    ''' Joins the two fields with a semicolon, for example package "Core" and version "2.1" give
    ''' "Core;2.1"; with both defaults left empty the result is just ";".
    ''' </summary>
    Public Function GetDependencyFileString()
        Dim myResult As String = $"{package};{version}"
        Return myResult
    End Function
End Class
Public Class PMEntryBase
    Public Property sname As String = ""
    ''' <summary>
    ''' Kann abweichend vom Standardwert zB als Windows-Style false sein (und soll dann nicht überschrieben werden)
    ''' </summary>
    ''' <returns></returns>
    Public Property overwriteable As Boolean = True
End Class
Public Class PMmacroEntry
    Inherits PMEntryBase

End Class
Public Class PMmacroTemplateEntry
    Inherits PMEntryBase

End Class
Public Class PMallgMacroCodeEntry
    Inherits PMEntryBase

End Class
''' <summary>
''' Only the XAML, Xamarin and Avalonia schema entries derive from this; style, resource and the
''' other entries inherit the bare base and have no description or tags.
''' </summary>
Public MustInherit Class PMSchemaBase
    Inherits PMEntryBase
    Public Property description As String = ""
    Public Property tags As New List(Of String)
End Class
Public Class PMxamlEntry
    Inherits PMSchemaBase

End Class
Public Class PMxamlStyleEntry
    Inherits PMEntryBase

End Class
Public Class PMxamarinEntry
    Inherits PMSchemaBase

End Class
Public Class PMxamarinStyleEntry
    Inherits PMEntryBase

End Class
Public Class PMAvaloniaSchemaEntry
    Inherits PMSchemaBase

End Class
Public Class PMAvaloniaStyleEntry
    Inherits PMEntryBase

End Class
Public Class PMAvaloniaResourceEntry
    Inherits PMEntryBase

End Class
Public Class PMmacroEditorPageEntry
    Inherits PMEntryBase

End Class
Public Class PMimageEntry
    Inherits PMEntryBase

End Class
#End Region


#Region "Entity"
Public Class NullArgumentError
    Public ReadOnly Property ArgumentName
    Public Sub New(ByVal argumentName)
        _ArgumentName = argumentName
    End Sub
End Class

Public Class SameTypeError
    ''' <summary>
    ''' A single shared instance that callers can use instead of creating new ones.
    ''' </summary>
    Public Shared [Default] As New SameTypeError
End Class

Public Structure UnequalPropertyValueInfo
    Public ReadOnly Property ItemType As Type
    Public ReadOnly Property UnequalProperties As List(Of Reflection.PropertyInfo)

    Public Sub New(ByVal itemType As Type, ByVal unequalProperties As List(Of Reflection.PropertyInfo))
        _ItemType = itemType
        _UnequalProperties = unequalProperties
    End Sub
End Structure
#End Region
