' Finds SimonVis include tags with regular expressions and turns each one into an IncludeResult
' holding a schema name and the replace-tag text. There are two routes. The full SiMonIncludeRegex
' with named groups serves GetIncludeResults, Replace and GetMatchResults. A simpler route serves
' ReplaceSimple and GetMatchResultSimple: _IncludeRegex picks out self-closing tags and two small
' patterns read their attributes. All patterns are shared and read-only, so they are built once
' for the type.
Option Explicit On
Option Infer Off

Imports System.Text.RegularExpressions

Public Class RegexIncludeParser
    ''' <summary>
    ''' Group names for the two attribute orders: the A groups hold the values when ReplaceTag comes
    ''' before IncludeSchema, and the B groups hold them when IncludeSchema comes first.
    ''' </summary>
    Private Const _ReplacesAGroupName As String = "replacesA"
    Private Const _ReplacesBGroupName As String = "replacesB"
    Private Const _IncludeAGroupName As String = "includeA"
    Private Const _IncludeBGroupName As String = "includeB"
    ''' <summary>
    ''' Accepts a self-closing tag or an open tag whose body runs lazily to the first closing tag.
    ''' The schema name is limited to letters, digits and _ . % $ # -, so a name holding ':', such
    ''' as a DK: schema, does not match.
    ''' </summary>
    Public Shared ReadOnly SiMonIncludeRegex As New Regex("\<SimonVis:simonInclude\s*(((ReplaceTag=""(?<" & _ReplacesAGroupName & ">.*?)"")?\s+IncludeSchema=""(?<" & _IncludeAGroupName & ">[A-Za-z0-9_\.%$#\-]+)"")|(IncludeSchema=""(?<" & _IncludeBGroupName & ">[A-Za-z0-9_\.%$#\-]+)""\s+(ReplaceTag=""(?<" & _ReplacesBGroupName & ">.*?)"")?))\s*((\/)|(\>[\s\S]*?\<\/SimonVis:simonInclude))\>")

    ''' <summary>
    ''' Matches only self-closing tags. The lazy group stops at the first "/&gt;" and captures all
    ''' attribute text in between.
    ''' </summary>
    Private Shared ReadOnly _IncludeRegex As New Regex("<SimonVis:simonInclude([\s\S]+?)\/>")
    ''' <summary>
    ''' The pattern starts with a literal space, so an attribute directly after a tab or newline is
    ''' not found. Unlike the full pattern, .+? admits any characters in the schema name, including
    ''' ':'.
    ''' </summary>
    Private Shared ReadOnly _IncludeSchemaRegex As New Regex(" IncludeSchema=""(.+?)""")
    Private Shared ReadOnly _ReplaceTagRegex As New Regex(" ReplaceTag=""(.*?)""")

    Public Shared Function GetIncludeResults(ByVal input As String) As List(Of IncludeResult)
        Dim includeResults As New List(Of IncludeResult)
        If String.IsNullOrWhiteSpace(input) Then Return includeResults
        ' the view methods get called several times ... so it's worth it to store the MatchCollection
        Dim matches As MatchCollection = SiMonIncludeRegex.Matches(input)
        If matches.Count = 0 Then Return includeResults

        For Each match As Match In matches.OfType(Of Match)()
            If Not match.Success Then Continue For
            Dim includeResult As IncludeResult = GetMatchResults(match)
            includeResults.Add(includeResult)
        Next
        Return includeResults
    End Function

    Public Shared Function ReplaceSimple(ByVal input As String, ByVal evaluator As MatchEvaluator) As String
        Return _IncludeRegex.Replace(input, evaluator)
    End Function

    Public Shared Function GetMatchResultSimple(match As Match) As IncludeResult
        ' Continues from a _IncludeRegex match, whose group 1 is the attribute text.
        If Not match.Success Then Return Nothing

        Dim value As String = match.Groups(1).ToString()
        Dim includeSchemaMatch As Match = _IncludeSchemaRegex.Match(value)
        Dim replaceTagMatch As Match = _ReplaceTagRegex.Match(value)

        Dim schema As String = ""
        Dim replaces As String = ""

        ' A tag without IncludeSchema yields Nothing. A tag without ReplaceTag yields an empty
        ' replace string.
        If Not includeSchemaMatch.Success Then Return Nothing

        schema = includeSchemaMatch.Groups(1).ToString()

        If replaceTagMatch.Success Then
            replaces = replaceTagMatch.Groups(1).ToString()
        End If

        Return New IncludeResult(schema, replaces)

    End Function

    Public Shared Function Replace(ByVal input As String, ByVal evaluator As MatchEvaluator) As String
        Return SiMonIncludeRegex.Replace(input, evaluator)
    End Function

    Public Shared Function GetMatchResults(ByVal match As Match) As IncludeResult
        If Not match.Success Then Return Nothing

        Dim groups As GroupCollection = match.Groups

        Dim includeA As String = GetGroupValueByGroupName(groups, _IncludeAGroupName)
        Dim includeB As String = GetGroupValueByGroupName(groups, _IncludeBGroupName)

        Dim replacesA As String = GetGroupValueByGroupName(groups, _ReplacesAGroupName)
        Dim replacesB As String = GetGroupValueByGroupName(groups, _ReplacesBGroupName)

        Dim hasIncludeA As Boolean = Not String.IsNullOrWhiteSpace(includeA)
        Dim hasIncludeB As Boolean = Not String.IsNullOrWhiteSpace(includeB)

        Dim hasReplacesA As Boolean = Not String.IsNullOrWhiteSpace(replacesA)
        Dim hasReplacesB As Boolean = Not String.IsNullOrWhiteSpace(replacesB)

        ' Only one alternative of the pattern takes part in a match, so one of the pairs is empty.
        ' If both were filled, the B values would win because they are assigned last.
        Dim include As String = ""
        If hasIncludeA Then include = includeA
        If hasIncludeB Then include = includeB

        Dim replaces As String = ""
        If hasReplacesA Then replaces = replacesA
        If hasReplacesB Then replaces = replacesB

        Return New IncludeResult(include, replaces)
    End Function

    Private Shared Function GetGroupValueByGroupName(groups As GroupCollection, groupName As String) As String
        Dim groupNumber As Integer = SiMonIncludeRegex.GroupNumberFromName(groupName)
        ' GroupNumberFromName returns -1 for an unknown name. A group that took no part in the
        ' match has an empty Value, so an absent attribute comes back as "".
        If groupNumber = -1 Then Return ""

        Dim group As [Group] = groups(groupNumber)
        If group Is Nothing Then Return ""

        Return group.Value
    End Function
End Class
