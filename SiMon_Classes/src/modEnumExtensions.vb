' Reads metadata attached to individual enum members by looking up each constant's field through
' reflection.
Imports System.ComponentModel
Imports System.Reflection

Public Module modEnumExtensions

    <Runtime.CompilerServices.Extension()>
    Public Function GetEnumDescription(EnumConstant As [Enum]) As String

        Dim fi As FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())
        Dim aattr() As DescriptionAttribute = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

        ' A member without a Description attribute falls back to its plain name.
        If (aattr.Length > 0) Then
            Return aattr(0).Description
        Else
            Return EnumConstant.ToString()
        End If

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetEnumAttribute(Of TAttribute)(EnumValue As [Enum]) As TAttribute

        Dim iType As Type = EnumValue.[GetType]()
        Dim name As String = [Enum].GetName(iType, EnumValue)
        ' Returns Nothing or the default value when the attribute is absent. Throws if the member
        ' has more than one attribute of that type.
        Return iType.GetField(name).GetCustomAttributes(False).OfType(Of TAttribute)().SingleOrDefault()

    End Function

End Module
