' Expands SimonVis include tags in XAML text by plain string searching. ReplaceIncludes finds the
' first "<SimonVis:simonInclude" and cuts the whole tag out with GetReplaceString. It reads the
' tag's pipe-separated replace tags and its schema name with GetArrayOfReplaceTags and
' GetSchemaName, then asks the base class for the replacement text. Schemas containing "DK:" go to
' HandleDKAsNewSchema and all others go to ReplaceCachedSchema, whose MayBeStatic value is carried
' into the next include. After each substitution the search restarts from the start of the text.
Option Explicit On
Option Infer Off

Imports SiMon_Logging.wrapper

Public Class DefaultXamlReplacer
    Inherits XamlReplacer

    Public Sub New(cache As clsCacheBase, userTag As String)
        MyBase.New(cache, userTag, False)
    End Sub

    ''' <summary>
    ''' Returns the expanded text, the last MayBeStatic value and no include set. On an exception it
    ''' logs and returns the text as far as it had got.
    ''' </summary>
    Protected Overrides Function ReplaceIncludes(inputS As String, maybeStatic As Integer, Optional replaceTagArray() As String = Nothing) As ReplaceResult

        Dim ReturnValue As String = inputS
        Try
            If ReturnValue Is Nothing Then ReturnValue = ""
            Dim konstIndex As Integer = 0
            Dim controlIndex As Integer = ReturnValue.IndexOf("<SimonVis:simonInclude")

            ' konstIndex is still 0 here, so this only means "a tag was found"; the variable is
            ' reused below for the IncludeSchema position.
            Dim gefunden As Boolean = controlIndex >= konstIndex
            Dim schema As String
            Dim replace As String
            Dim replaceCodeResult As ReplaceResult
            While gefunden

                ' Each include gets its replace tags from its own tag text, never from the
                ' caller's array.
                replaceTagArray = Nothing
                'Construct replaceString
                Dim replaceString As String = GetReplaceString(ReturnValue, controlIndex)

                replace = ""

                'Check, if we have a replaceTag and split into array if we do
                replaceTagArray = GetArrayOfReplaceTags(replaceString)

                konstIndex = replaceString.IndexOf("IncludeSchema=""")
                ' Position 0 counts as not found, because the attribute always follows the tag
                ' name. Without IncludeSchema, replace stays empty and the tag is simply deleted.
                If konstIndex > 0 Then
                    schema = GetSchemaName(replaceString, konstIndex)

                    If schema.Contains("DK:") Then
                        replaceCodeResult = HandleDKAsNewSchema(schema, replaceTagArray)
                    Else
                        replaceCodeResult = ReplaceCachedSchema(schema, maybeStatic, replaceTagArray)
                    End If

                    replace = replaceCodeResult.Replacement
                    maybeStatic = replaceCodeResult.MayBeStatic

                End If

                ' String.Replace swaps every identical copy of this tag at once. An empty
                ' replaceString, from a tag with no closing '>', makes String.Replace throw, which
                ' ends the loop through the catch block.
                ReturnValue = ReturnValue.Replace(replaceString, replace)
                ' Searching again from index 0 also picks up include tags that arrived inside the
                ' inserted text.
                controlIndex = ReturnValue.IndexOf("<SimonVis:simonInclude")
                gefunden = controlIndex >= 0
            End While
        Catch ex As Exception
            LogError(ex, True)
        End Try

        Return New ReplaceResult(ReturnValue, maybeStatic, Nothing)
    End Function

    Friend Function GetReplaceString(returnValue As String, startIndex As Integer) As String
        If String.IsNullOrWhiteSpace(returnValue) OrElse
           startIndex < 0 OrElse
           startIndex >= returnValue.Length Then Return ""

        Dim endIndex As Integer = returnValue.IndexOf(">", startIndex + 1)

        If endIndex < 0 Then Return ""

        ' A '>' directly after '/' ends a self-closing tag. Otherwise the span runs to the next
        ' '>' after the opening tag, which is the closing tag's own '>' only if the body contains
        ' no '>'.
        If returnValue.Substring(endIndex - 1, 2) = "/>" Then
            'selfclosing tag
            Return returnValue.Substring(startIndex, endIndex - startIndex + 1)
        Else
            'open tag go on until ToEnd
            endIndex = returnValue.IndexOf(">", endIndex + 1)
            If endIndex < 0 Then Return ""
            Return returnValue.Substring(startIndex, endIndex - startIndex + 1)
        End If
    End Function

    Friend Function GetArrayOfReplaceTags(replaceString As String) As String()
        If replaceString Is Nothing Then Return Nothing

        Dim indexOfReplaceTag As Integer = replaceString.IndexOf("ReplaceTag=""")

        If indexOfReplaceTag > 0 Then
            ' 12 is the length of ReplaceTag=", so the value starts right after the quote. For
            ' example, ReplaceTag="a | b" yields {"a", "b"}.
            Dim endOfReplaceTag As Integer = replaceString.IndexOf("""", indexOfReplaceTag + 12)

            If endOfReplaceTag < 0 Then Return Nothing

            Dim replaceTagString As String = replaceString.Substring(indexOfReplaceTag + 12, endOfReplaceTag - indexOfReplaceTag - 12)

            ' A single tag without '|' returns Nothing, the same as having no attribute at all.
            If Not String.IsNullOrWhiteSpace(replaceTagString) AndAlso replaceTagString.Contains("|") Then
                Dim splitArr As String() = replaceTagString.Split("|"c)

                Return splitArr.Select(Function(tag As String) tag.Trim()).ToArray()
            End If
        End If
        Return Nothing
    End Function

    Friend Function GetSchemaName(replaceString As String, startIndex As Integer) As String
        If String.IsNullOrWhiteSpace(replaceString) OrElse
           startIndex < 0 OrElse
           startIndex > replaceString.Length OrElse
           replaceString.Length < 15 Then Return ""

        ' 15 is the length of IncludeSchema=". With startIndex 23 in <SimonVis:simonInclude
        ' IncludeSchema="Pump1"/>, the name starts at 38 and the closing quote is at 43, so the
        ' length 43-23-15 = 5 gives Pump1.
        Dim endIndex As Integer = replaceString.IndexOf("""", startIndex + 15)
        If endIndex < 0 Then Return ""

        Return replaceString.Substring(startIndex + 15, endIndex - startIndex - 15)
    End Function

End Class
