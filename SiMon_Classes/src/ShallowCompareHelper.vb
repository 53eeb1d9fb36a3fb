Imports System.Reflection
Imports SiMon_Unsafe

''' <summary>
''' With the AreShallowEqual method, shallow comparison is implemented.
''' Use the ShallowEqualPropertyAttribute to define properties that should be considered as shallow-equal.
''' </summary>
Public Class ShallowCompareHelper

    ''' <summary>
    ''' One shared instance serves every comparison on all threads.
    ''' </summary>
    Private Shared _WhitespaceNormaliseService As IWhitespaceNormaliseService = New WhitespaceNormaliseService()

    ''' <summary>
    ''' Compares two Objects for equality having the user of reflexion (here, the move away from there stated)
    ''' </summary>
    ''' <typeparam name="T">Typeparameter</typeparam>
    ''' <param name="item1">Objekt A</param>
    ''' <param name="item2">Objekt B</param>
    ''' <returns>Boolean</returns>
    Public Shared Function AreShallowEqual(Of T As IShallowEquatable(Of T))(item1 As T, item2 As T) As OneOf.OneOf(Of OneOf.Types.[True], UnequalPropertyValueInfo)

        ' Only public properties marked with ShallowEqualPropertyAttribute (and not ignore) are compared. Every
        ' differing property is collected, not just the first one.
        Dim myType As Type = GetType(T)
        Dim myPropertyList As PropertyInfo() = myType.GetProperties()
        Dim myDifferentPropertyList As List(Of PropertyInfo) = New List(Of PropertyInfo)

        For Each [property] As PropertyInfo In myPropertyList

            Dim myShallowCompareAttribute = GetShallowAttribute([property])

            If myShallowCompareAttribute Is Nothing OrElse myShallowCompareAttribute.Ignore Then

                ' Property will be not compared
                Continue For

            End If

            Dim value1 As Object = [property].GetValue(item1)
            Dim value2 As Object = [property].GetValue(item2)

            ' Test Shallow Equality for Object
            If AreEqual(value1, value2, myShallowCompareAttribute) = False Then

                myDifferentPropertyList.Add([property])

            End If

        Next

        ' An empty list, including a type with no marked properties, means the items are equal.
        If myDifferentPropertyList.Count > 0 Then

            Return New UnequalPropertyValueInfo(myType, myDifferentPropertyList)

        Else

            Return New OneOf.Types.[True]

        End If

    End Function

    ''' <summary>
    ''' Returns Nothing for unmarked properties, and the caller skips them.
    ''' </summary>
    Private Shared Function GetShallowAttribute(propertyInfo As PropertyInfo) As ShallowEqualPropertyAttribute

        Dim myAttribute As Attribute = propertyInfo.GetCustomAttribute(GetType(ShallowEqualPropertyAttribute))

        If myAttribute Is Nothing Then

            Return Nothing

        Else

            Return CType(myAttribute, ShallowEqualPropertyAttribute)

        End If

    End Function

    ''' <summary>
    ''' Methode for Shallow Compare of Two Objects
    ''' </summary>
    ''' <param name="item1">Object A</param>
    ''' <param name="item2">Object B</param>
    ''' <returns>Boolean</returns>
    Public Shared Function AreEqual(item1 As Object, item2 As Object, attribute As ShallowEqualPropertyAttribute) As Boolean

        ' Objekte sind Gleich
        ' --------------------
        If item1 Is item2 Then Return True

        ' Wenn ein Objekt Nothing ist return false
        ' ----------------------------------------
        If (item1 Is Nothing OrElse item2 Is Nothing) Then Return False

        ' Wenn Objekte unterschiedliche Typen haben, false zurückgeben
        ' ------------------------------------------------------------
        If item1.[GetType]() IsNot item2.[GetType]() Then Return False

        ' By this point both values are non-null and of exactly the same runtime type. A derived
        ' instance never equals a base one, while two Nothing values or the same reference are
        ' already equal.
        Dim myType As Type = item1.GetType()

        ' Die Kompare Möglichkeiten:
        ' über EqualityComparer<value Typ>.Default.Equals
        ' oder .Equals()

        Select Case myType

            Case GetType(String)

                Return AreEqual(CStr(item1), CStr(item2), attribute)

            ' Byte arrays are compared by content. The Case Else path would only compare
            ' references for arrays.
            Case GetType(Byte())

                Return AreEqual(CType(item1, Byte()), CType(item2, Byte()))

            Case Else

                Return Object.Equals(item1, item2)

        End Select

    End Function

    ''' <summary>
    ''' Normalisation applies only when both EnableTextDiff and NormaliseWhitespace are set.
    ''' Otherwise the ordinal, case-sensitive comparison runs on the raw text.
    ''' </summary>
    Public Shared Function AreEqual(item1 As String, item2 As String, compareAttribute As ShallowEqualPropertyAttribute) As Boolean

        If compareAttribute.EnableTextDiff = True AndAlso compareAttribute.NormaliseWhitespace = True Then

            Dim myNormalisedValueItem1 As String = _WhitespaceNormaliseService.NormaliseNewLineCharacters(item1)
            Dim myNormalisedValueItem2 As String = _WhitespaceNormaliseService.NormaliseNewLineCharacters(item2)

            Return String.Equals(myNormalisedValueItem1, myNormalisedValueItem2)

        Else

            Return String.Equals(item1, item2)


        End If

    End Function

    ''' <summary>
    ''' Either side being Nothing gives False. Through the Object overload, two Nothing values
    ''' already returned True.
    ''' </summary>
    Public Shared Function AreEqual(item1 As Byte(), item2 As Byte()) As Boolean

        If item1 Is Nothing OrElse item2 Is Nothing Then Return False

        Return ByteArrayComparison.UnsafeLongByteComparison(item1, item2)

    End Function

End Class
