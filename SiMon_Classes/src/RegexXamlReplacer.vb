' Expands self-closing include tags in XAML in a single regex pass, using the simple parsing route
' of RegexIncludeParser. A MatchEvaluator closure handles each tag in document order. It updates
' two captured locals as it goes: the combined MayBeStatic value and the set of included schema
' names. Both are returned with the expanded text.
Option Explicit On
Option Infer Off

Imports System.Text.RegularExpressions
Imports SiMon_Logging.wrapper

Public Class RegexXamlReplacer
    Inherits XamlReplacer

    Public Sub New(cache As clsCacheBase, userTag As String)
        MyBase.New(cache, userTag, False)
    End Sub

    Protected Overrides Function ReplaceIncludes(inputS As String, maybeStatic As Integer, Optional replaceTagArray() As String = Nothing) As ReplaceResult
        Dim ReturnValue As String = inputS
        Dim innerMayBeStatic As Integer = maybeStatic
        Dim includedSchemas As New HashSet(Of String)
        Try
            Dim evaluator As MatchEvaluator = Function(match As Match)
                                                  Dim includeResult As IncludeResult = RegexIncludeParser.GetMatchResultSimple(match)
                                                  Dim replaceCodeResult As ReplaceResult
                                                  ' A tag without IncludeSchema is replaced by an XML
                                                  ' comment rather than removed.
                                                  If includeResult Is Nothing Then Return "<!-- missing include -->"

                                                  Dim schema As String = includeResult.Schema
                                                  ' Splitting an empty Replaces value gives a
                                                  ' one-element array holding "", whereas
                                                  ' DefaultXamlReplacer passes Nothing in that case.
                                                  Dim replaceTags As String() = includeResult.Replaces.Split("|"c)

                                                  Dim replace As String = "<!-- missing include -->"

                                                  If schema.Contains("DK:") Then
                                                      replaceCodeResult = HandleDKAsNewSchema(schema, replaceTags)
                                                      ' A DK: include forces the running flag to 0 and is
                                                      ' not recorded in the set.
                                                      innerMayBeStatic = 0
                                                  Else
                                                      replaceCodeResult = ReplaceCachedSchema(schema, innerMayBeStatic, replaceTags)
                                                      ' Each cached include folds its own MayBeStatic into
                                                      ' the running value. Its schema and the schemas it
                                                      ' pulled in itself are merged into the set, and the
                                                      ' HashSet drops duplicates.
                                                      innerMayBeStatic = SetStaticVariable(innerMayBeStatic, replaceCodeResult.MayBeStatic)
                                                      includedSchemas.Add(schema)
                                                      For Each includedSchema As String In replaceCodeResult.Includes
                                                          includedSchemas.Add(includedSchema)
                                                      Next
                                                  End If

                                                  replace = replaceCodeResult.Replacement
                                                  Return replace
                                              End Function
            ' Regex.Replace does not rescan inserted text, so include tags inside a replacement
            ' are left as they are.
            ReturnValue = RegexIncludeParser.ReplaceSimple(ReturnValue, evaluator)

        Catch ex As Exception
            LogError(ex, True)
        End Try

        ' After an exception, ReturnValue is still the untouched input, while the flag and the set
        ' keep whatever earlier matches added.
        Return New ReplaceResult(ReturnValue, innerMayBeStatic, includedSchemas)
    End Function

End Class
