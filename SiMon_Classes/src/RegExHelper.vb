Imports System.Text.RegularExpressions

Public Module RegExHelper

    Public Function ServerPortSplit(_line As String, ByRef _server As String, ByRef _port As Integer) As Boolean

        ' server is greedy, so the split happens at the last colon followed by 2 to 5 digits. The
        ' pattern is not anchored, so "h:123456" gives port 12345. A one-digit port fails, and
        ' ports up to 99999 pass.
        Dim myRegEx As New Regex("(?<server>.*):(?<port>\d{2,5})")

        ' Wenn String NULL return
        ' -----------------------
        If String.IsNullOrEmpty(_line) = True Then Return False

        ' Check RegEx Values
        ' ------------------
        Dim myRegExMatch = myRegEx.Match(_line)
        If myRegExMatch.Success = False Then Return False

        Dim myRegExGroup = myRegExMatch.Groups("port")
        If myRegExGroup Is Nothing Then Return False

        If Integer.TryParse(myRegExGroup.Value, _port) = False Then Return False

        myRegExGroup = myRegExMatch.Groups("server")
        If myRegExGroup Is Nothing Then Return False

        _server = myRegExGroup.Value

        Return True

    End Function

    ''' <summary>
    ''' Singleline mode lets a comment span lines. The lazy .*? stops at the first "--&gt;". A null
    ''' xaml throws.
    ''' </summary>
    Public Function ExtractCommentContent(xaml As String) As String

        ' Define the regex pattern to match comments
        Dim commentPattern As String = "<!--(.*?)-->"

        ' Find all matches in the XAML string
        Dim matches As MatchCollection = Regex.Matches(xaml, commentPattern, RegexOptions.Singleline)

        ' If matches are found, process and return the content of the first match
        If matches.Count > 0 Then
            ' Extract and return the content of the first comment
            Return matches(0).Groups(1).Value.Trim()
        Else
            ' Return an empty string if no comments are found
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Removes every comment, each ending at its own first "--&gt;", with the same Singleline
    ''' handling.
    ''' </summary>
    Public Function RemoveComments(xaml As String) As String

        ' Define the regex pattern to match comments
        Dim commentPattern As String = "<!--.*?-->"

        ' Remove all comments from the XAML string
        Dim xamlWithoutComments As String = Regex.Replace(xaml, commentPattern, String.Empty, RegexOptions.Singleline)

        Return xamlWithoutComments

    End Function

End Module
