' Expands custom markers in XAML text and returns the rewritten markup. ReplaceAll runs the stages
' in a fixed order: version sections, the caller's search/replace pairs, the user tag, SDK tags
' and SimonDK tags, and then hands the result to ReplaceIncludes. The shared cache supplies the
' data-configuration dictionaries that the tag stages read. It also holds the cached schemas that
' ReplaceCachedSchema and HandleDKAsNewSchema feed back through ReplaceAll. Missing-schema
' messages build up in a shared list until ClearErrorMessages empties it. Each regex stage logs
' its own exceptions and, in debug mode, its elapsed milliseconds.
Imports System.Text.RegularExpressions
Imports SiMon_Logging

''' <summary>
''' Sets Filereplacements for xaml files
''' </summary>
Partial Public MustInherit Class XamlReplacer
    Implements IXamlReplacer

    Protected ReadOnly _Version As Version
    Protected ReadOnly _Cache As clsCacheBase
    ''' <summary>
    ''' GetErrorMessages hands out this list itself, so a caller keeps seeing messages added later.
    ''' Only ReplaceCachedSchema adds to it.
    ''' </summary>
    Protected ReadOnly _ErrorMessages As List(Of String)
    Protected ReadOnly _UserTag As String = ""
    ''' <summary>
    ''' When true, each regex stage logs how many milliseconds its Replace call took.
    ''' </summary>
    Protected ReadOnly _DebuggerVersion As Boolean

    sub New(cache as clsCacheBase, userTag As String, Optional showDebugInformation As Boolean = False)            
       _Version = modAssembly.GetAssemblyVersion()
       _ErrorMessages = New List(Of String)()
       _Cache = cache
       _UserTag = userTag
       _DebuggerVersion = showDebugInformation
    End sub
            
    ''' <summary>
    ''' The order of the stages matters. Version sections are resolved first, so tags inside a
    ''' section that is dropped are never looked up. Replace pairs run before the user tag, so a
    ''' pair whose output contains $USERTAG$ is still expanded. SDK output has the form [name],
    ''' which the later SimonDK pattern does not match. A null input yields ReplaceResult.Empty.
    ''' </summary>
    Public Function ReplaceAll(inputS As String, isCacheable As Integer, Optional replaceTagArray() As String = Nothing) As ReplaceResult
        Dim schemaString As String = inputS
        Try
            If schemaString Is Nothing Then
                Return ReplaceResult.Empty
            End If
            schemaString = ReplaceVersionTags(schemaString, _Version)
            schemaString = ReplaceReplaceTags(schemaString, replaceTagArray)
            schemaString = ReplaceUserTag(schemaString)
            schemaString = ReplaceSDKs(schemaString)
            schemaString = ReplaceSimonDKs(schemaString)
            Return ReplaceIncludes(schemaString, isCacheable, replaceTagArray)
        Catch ex As Exception
            LogError(ex, True)
        End Try
        ' Reached only after an exception. The text holds the output of the last stage that
        ' finished, and it is returned with the caller's cacheability value.
        Return New ReplaceResult(schemaString, isCacheable, Nothing)
    End Function

    Public Function GetErrorMessages() As List(Of String)
        Return _ErrorMessages
    End Function

    Public Sub ClearErrorMessages()
        _ErrorMessages.Clear()
    End Sub

    ''' <summary>
    ''' Names are matched exactly, case-sensitively and first match first, so "Main" does not find
    ''' "main". Entries with a null sName are skipped. A found schema goes through the full
    ''' ReplaceAll pipeline with maybeStatic passed on unchanged. An unknown name is recorded in the
    ''' error list, logged, and answered with ReplaceResult.Empty.
    ''' </summary>
    Friend Function ReplaceCachedSchema (schemaSName As String, maybeStatic As Integer, replaceTagArray() As String)As ReplaceResult
        If String.IsNullOrWhiteSpace(schemaSName) Then
            Return ReplaceResult.Empty
        End If
        Dim schema = _Cache.CachedSchemaXAML.FirstOrDefault(Function(x) x.sName IsNot Nothing AndAlso x.sName.Equals(schemaSName))
        If schema IsNot Nothing Then
            Return ReplaceAll(schema.bXAML, maybeStatic, replaceTagArray)
        End If
        Dim errorMessage As String = String.Format("Schema {0} does not exist.", schemaSName)
        _ErrorMessages.Add(errorMessage)
        LogInfo(errorMessage, True)
        Return ReplaceResult.Empty
    End Function

    ''' <summary>
    ''' Treats a data configuration's current value as XAML. Every "DK:" in the name is removed, so
    ''' "DK:Tank1" becomes "Tank1". The name is registered first, which either flags an existing
    ''' entry for refresh or creates a temporary numeric entry. Its LastValue then goes through
    ''' ReplaceAll with cacheability 0. An unknown name gives ReplaceResult.Empty.
    ''' </summary>
    Friend Function HandleDKAsNewSchema(schemaSName As String, replaceTagArray() As String) As ReplaceResult
        If String.IsNullOrWhiteSpace(schemaSName) Then
            Return ReplaceResult.Empty
        End If
        Dim isStatic = 0
        schemaSName = schemaSName.Replace("DK:", "")
        AddToDataKCollIfNotExists(schemaSName)
        Dim dk As clsDataKonfig = Nothing
        If _Cache.NewDKCacheDictionary Is Nothing Then
            Return ReplaceResult.Empty
        End If
        If _Cache.NewDKCacheDictionary.TryGetValue(schemaSName, dk) Then
            Return ReplaceAll(dk.LastValue, isStatic, replaceTagArray)
        End If
        Return ReplaceResult.Empty
    End Function

    ''' <summary>
    ''' Once the old value is 0 the result stays 0 whatever the new value is. Otherwise the new
    ''' value wins. For example, (0, 1) gives 0, (1, 0) gives 0 and (2, 1) gives 1.
    ''' </summary>
    Public Shared Function SetStaticVariable(oldValue As Integer, newValue As Integer) As Integer
        If oldValue = 0 Then Return 0
        Return newValue
    End Function

    ''' <summary>
    ''' Replaces SimonDKs in xaml-files
    ''' </summary>
    ''' <remarks>Will not replace DK if DK not found in cache</remarks>
    Public Function ReplaceSimonDKs(inputS As String) As String
        Dim newSchema As String = ""
        Try
            ' Matches $|SimonDK:name|$ with a name made of letters, digits, spaces and _ # $ % @ .
            ' -. For example, $|SimonDK:Tank 1.Level|$ becomes the LastValue of the entry "Tank
            ' 1.Level".
            Dim myREgEx As New System.Text.RegularExpressions.Regex("\$\|SimonDK:([_ A-Za-z0-9#$%@\.\-]+)\|\$")
            Dim myMatcheval As New MatchEvaluator(
                            Function(match As System.Text.RegularExpressions.Match)
                                If match.Groups.Count > 1 Then
                                    Dim dkName As String = match.Groups(1).Value
                                    Dim myDk As clsDataKonfig = Nothing
                                    Dim value = dkName
                                    ' The primary dictionary is checked before the X dictionary,
                                    ' so it wins when both hold the name. An unknown name is
                                    ' replaced by the bare name with its $|SimonDK: and |$ markers
                                    ' stripped.
                                    If _Cache.NewDKCacheDictionary.TryGetValue(dkName, myDk) OrElse _Cache.NewDKCacheDictionaryX.TryGetValue(dkName, myDk) Then
                                            value = myDk.LastValue
                                        End If
                                    Return value
                                Else
                                    Return "[@xNetViewerDkNotFound]"
                                End If
                            End Function)

            Dim watch As New Stopwatch()
            watch.Start()
            newSchema = myREgEx.Replace(inputS, myMatcheval)
            watch.Stop()
            If _DebuggerVersion Then LogInfo($"{NameOf(ReplaceSimonDKs)}: {watch.ElapsedMilliseconds}", True)
        Catch ex As Exception
            LogError(ex, True)
            ' On failure the input comes back unchanged, or as "" when it was null.
            newSchema = If(inputS, "")
        End Try
        Return newSchema
    End Function

    ''' <summary>
    ''' Replaces DK in xaml-files
    ''' </summary>
    ''' <remarks>Replaces with [@xNetViewerDkNotFound] if DK not found in cache</remarks>
    Public Function ReplaceSDKs(inputS As String) As String
        Dim newSchema As String = ""
        Try
            ' Only rewrites the tag form and inserts no value. For example, [SDK:Tank1] becomes
            ' [Tank1] when either dictionary holds "Tank1", and becomes [@xNetViewerDkNotFound]
            ' otherwise.
            Dim myREgEx As New System.Text.RegularExpressions.Regex("\[SDK:([_ A-Za-z0-9#$%@\.\-]+)\]")
            Dim myMatcheval As New MatchEvaluator(
                            Function(match As System.Text.RegularExpressions.Match)
                                If match.Groups.Count > 1 Then
                                    Dim dkName As String = match.Groups(1).Value
                                    If _Cache.NewDKCacheDictionary.ContainsKey(dkName) OrElse _Cache.NewDKCacheDictionaryX.ContainsKey(dkName) Then
                                        Return String.Format("[{0}]", dkName)
                                    End If
                                End If
                                Return "[@xNetViewerDkNotFound]"
                            End Function)

            Dim watch As New Stopwatch()
            watch.Start()
            newSchema = myREgEx.Replace(inputS, myMatcheval)
            watch.Stop()
            If _DebuggerVersion Then LogInfo($"{NameOf(ReplaceSDKs)}: {watch.ElapsedMilliseconds}", True)
        Catch ex As Exception
            LogError(ex, True)
            newSchema = If(inputS, "")
        End Try
        Return newSchema
    End Function

    ''' <summary>
    ''' Replaces Version tags in xaml
    ''' </summary>
    ''' <param name="currentVersion">Version of current assembly</param>
    ''' <remarks>Replace does not occur if regEx contains error</remarks>
    Public Function ReplaceVersionTags(inputS As String, currentVersion As Version) As String
        Dim newSchema As String = ""
        Try
            ' Syntax: <!-- @VIEWERVERSION op x.y[.z][!] content @VIEWERVERSION -->, optionally
            ' followed by else content and <!-- @VIEWERVERSION ELSE -->. The else body
            ' ends at the next ELSE marker and holds no other version section.
            Dim versionRegex As New System.Text.RegularExpressions.Regex("(\<\!--\s*\@VIEWERVERSION ([<>!=]=?)?(\d+\.\d+(\.\d+)?)(!)?\s*([\s\S]*?)@VIEWERVERSION\s*-->(((?:(?!<!--\s*@VIEWERVERSION)[\S\s])*)<!-- @VIEWERVERSION ELSE -->)?)")
            ' Worked example with current version 2.5.3. In "<!-- @VIEWERVERSION >=2.4 A
            ' @VIEWERVERSION -->" the operator is ">=" and no patch is given, so two parts are
            ' compared: 2.5 >= 2.4 is true and the section becomes "A". With "<2.4!" instead, the
            ' comparison fails and the negation yields the wrong-version container.
            Dim IncludeMatcheval As New MatchEvaluator(
                            Function(match As System.Text.RegularExpressions.Match)
                                ' Group 0 = everything
                                ' Group 1 = everything without any leading and trailing whitespace
                                ' Group 2 = compare operator
                                ' Group 3 = version string
                                ' Group 4 = patch part of version string
                                ' Group 5 = ! if set
                                ' Group 6 = success part
                                ' Group 7 = not matched propposition
                                ' Group 8 = trimmed not matched propposition
                                Dim groups = match.Groups
                                If groups.Count <> 9 Then
                                    Return "<!-- invalid group count when trying to match -->"
                                End If
                                ' extract all needed values
                                Dim operatorContent As String = groups(2).Value
                                Dim versionString As String = groups(3).Value
                                Dim patchVersionPartString As String = groups(4).Value
                                Dim negationOperatorString As String = groups(5).Value
                                Dim containerContentIfTrue As String = groups(6).Value
                                Dim containerContentIfNotMatching As String = groups(7).Value
                                ' Group 7 includes the ELSE marker itself, so
                                ' showElsePartOfContainer is true whenever the marker is present,
                                ' even with an empty else body. Group 8 is the body alone,
                                ' trimmed.
                                Dim containerContentIfNotMatchingTrimmed As String = groups(8).Value?.Trim()
                                ' operator checks if PATCH (x.x.PATCH) version should matter for comparison
                                Dim matchPatchVersion As Boolean = Not String.IsNullOrWhiteSpace(patchVersionPartString)
                                ' negation operator shows normally a wrong-version-container
                                Dim negateTrueComparison As Boolean = Not String.IsNullOrWhiteSpace(negationOperatorString) AndAlso negationOperatorString.Equals("!")
                                ' checks if else part of container (outside of generated one by the negation) should be shown
                                Dim showElsePartOfContainer As Boolean = Not String.IsNullOrWhiteSpace(containerContentIfNotMatching)
                                Dim versionFound As Version = Nothing
                                  If Not Version.TryParse(versionString, versionFound) Then
                                    Return "<!-- invalid version string -->"
                                End If
                                Dim significantParts As Integer = 2 ' major and minor
                                If matchPatchVersion Then
                                    significantParts = 3
                                End If
                                Dim defaultCompareType As VersionCompareOperator = VersionCompareOperator.GreaterOrEqual
                                ' With no operator, or one the extension does not map, the
                                ' comparison falls back to GreaterOrEqual.
                                Dim compareType As Nullable(Of VersionCompareOperator) = VersionCompareOperatorStringExtension.GetVersionCompareOperator(operatorContent)
                                If compareType.HasValue Then
                                    defaultCompareType = compareType.Value
                                End If
                                Dim canBeShown As Boolean = CheckVersions(currentVersion, versionFound, defaultCompareType, significantParts)
                                ' in case version comparison returns true
                                If canBeShown Then
                                    Return containerContentIfTrue
                                End If
                                ' show wrong version container in any non-matching case with negation operator
                                If negateTrueComparison Then
                                    Return CreateWrongVersionContainer(currentVersion, versionFound, defaultCompareType)
                                End If
                                ' show the else-part in any non-matching but non-negation-operator case
                                If showElsePartOfContainer Then
                                    Return containerContentIfNotMatchingTrimmed
                                End If
                                ' else show nothing
                                Return ""
                            End Function)
            Dim watch As New Stopwatch()
            watch.Start()
            ' Matches are replaced left to right without overlapping. The lazy content group ends
            ' each section at the first closing marker, so sections cannot be nested.
            newSchema = versionRegex.Replace(inputS, IncludeMatcheval)
            watch.Stop()
            If _DebuggerVersion Then LogInfo($"{NameOf(ReplaceVersionTags)}: {watch.ElapsedMilliseconds}", True)
        Catch ex As Exception
            LogError(ex, True)
        End Try
        Return newSchema
    End Function

    ''' <summary>
    ''' Replaces Platform tags in xaml
    ''' </summary>
    ''' <param name="platformTag">Platform name, e.g. "Android"</param>
    ''' <remarks>Replace does not occur if regEx contains error</remarks>
    Public Function ReplacePlatformTags(inputS As String, platformTag As String) As String
        Dim newSchema As String = ""
        Try
            ' Matches <!-- @PLATFORM Name content @PLATFORM -->, where the final ">" is optional.
            ' The content is kept when Name equals platformTag ignoring case and is removed
            ' otherwise. For example, with platformTag "android" an "Android" section survives and
            ' a "Windows" section disappears. ReplaceAll does not call this method, so callers
            ' must run it themselves.
            Dim versionRegex As New System.Text.RegularExpressions.Regex("(\<\!--\s*\@PLATFORM ([A-Za-z]+)([\s\S]*?)@PLATFORM -->?)")
            Dim IncludeMatcheval As New MatchEvaluator(
                            Function(match As System.Text.RegularExpressions.Match)
                                ' Group 0 = everything
                                ' Group 1 = everything without any leading and trailing whitespace
                                ' Group 2 = platform name
                                ' Group 3 = Content to control visibility on
                                Dim groups = match.Groups
                                Dim everything As String = groups(1).Value
                                Dim platformString As String = groups(2).Value
                                Dim platformContent As String = groups(3).Value
                                If platformTag.Equals(platformString, StringComparison.InvariantCultureIgnoreCase) Then
                                    Return platformContent
                                End If
                                Return ""
                            End Function)
            Dim watch As New Stopwatch()
            watch.Start()
            newSchema = versionRegex.Replace(inputS, IncludeMatcheval)
            watch.Stop()
            If _DebuggerVersion Then LogInfo($"{NameOf(ReplacePlatformTags)}: {watch.ElapsedMilliseconds}", True)
        Catch ex As Exception
            LogError(ex, True)
        End Try
        Return newSchema
    End Function

    ''' <summary>
    ''' Replaces $USERTAG$ with the name of the User
    ''' </summary>
    ''' <param name="schemaString">InputString (XAML)</param>
    ''' <returns>New Schema</returns>
    Friend Function ReplaceUserTag(schemaString As String) As String
        ' Inside ReplaceAll the text is never null here, because ReplaceReplaceTags turns null or
        ' whitespace into "".
        If schemaString.Contains("$USERTAG$") Then
            schemaString = schemaString.Replace("$USERTAG$", _UserTag)
        End If
        Return schemaString
    End Function

    ''' <summary>
    ''' Replaces $USERTAG$ with the name of the User
    ''' </summary>
    ''' <param name="schemaString">InputString (XAML)</param>
    ''' <returns>New Schema</returns>
    Private Function IXamlReplacer_ReplaceUserTag(schemaString As String) As String Implements IXamlReplacer.ReplaceUserTag
        ' The explicit interface implementation forwards to the Friend method, so ReplaceUserTag
        ' can satisfy IXamlReplacer without becoming Public.
        Return ReplaceUserTag(schemaString)
    End Function

    ''' <summary>
    ''' Reads the array as consecutive (search, replacement) pairs and applies them in order, so
    ''' later pairs see the output of earlier ones. Whitespace-only input is returned as "". A null
    ''' or empty search entry makes String.Replace throw, and ReplaceAll catches that.
    ''' </summary>
    Public Function ReplaceReplaceTags(newSchemaString As String, replaceTagArray() As String) As String
        If String.IsNullOrWhiteSpace(newSchemaString) Then
            Return ""
        End If
        If replaceTagArray Is Nothing OrElse replaceTagArray.Length <= 0 Then
            Return newSchemaString
        End If
        For i As Integer = 1 To replaceTagArray.Length
            ' Skips a trailing search entry that has no replacement. For {"A","B","C"}, A is
            ' replaced with B, then i reaches 3 and 3 < 4 exits the loop, so "C" is ignored.
            If replaceTagArray.Length < i + 1 Then
                Exit For
            End If
            'replace in newSchema
            newSchemaString = newSchemaString.Replace(replaceTagArray(i - 1), replaceTagArray(i))
            ' Combined with the loop's own step, this advances i by two: i takes the values 1, 3,
            ' 5 and so on, one per pair.
            i += 1
        Next
        Return newSchemaString
    End Function

    ''' <summary>
    ''' Adds a DataKonfig to the NewDKCacheDictionary and triggers an update in SiMonModules by dataRefresh
    ''' </summary>
    ''' <param name="sName">sName</param>
    ''' <returns>DataKonfig from Collection</returns>
    Friend Function AddToDataKCollIfNotExists(sName As String) As clsDataKonfig
        ' An existing entry is flagged ToRefresh = 1 and returned. A missing one is built fresh
        ' and is cached only if its ID is positive. Otherwise a temporary numeric entry with value
        ' "0" is created and returned without the refresh flag. An empty name returns Nothing, and
        ' on an exception whatever dk holds at that point is returned.
        Dim dk As clsDataKonfig = Nothing
        Try
            If String.IsNullOrEmpty(sName) Then Return Nothing
            If Not _Cache.NewDKCacheDictionary.TryGetValue(sName, dk) Then
                dk = New clsDataKonfig
                If dk.ID > 0 Then
                    _Cache.DKCacheAdd(dk, False)
                Else
                    dk = AddTempDataKonfig(sName, sName, "0", clsDataKonfig.DataKonfigTyp._Numeric)
                    Return dk
                End If
            End If
            dk.ToRefresh = 1
        Catch ex As Exception
            LogError(ex, True)
        End Try
        Return dk
    End Function

    ''' <summary>
    ''' Adds a DataKonfig to the NewDKCacheDictionary
    ''' </summary>
    ''' <param name="Bez">Bez</param>
    ''' <param name="sName">sName</param>
    ''' <param name="Value">Dk Value as string</param>
    ''' <param name="valtyp">Dk Type</param>
    ''' <returns>DataKonfig</returns>
    Friend Function AddTempDataKonfig(Bez As String, sName As String, Value As String, Optional valtyp As clsDataKonfig.DataKonfigTyp = clsDataKonfig.DataKonfigTyp._nix) As clsDataKonfig
        ' Builds an entry with ID -999 and no history, and stores Value parsed to the requested
        ' type. _nix is stored as a String entry. A value that fails to parse, such as "abc" for
        ' _Numeric, is logged, nothing is cached and Nothing is returned. Types not listed still
        ' get added, only without a value.
        Dim dk As New clsDataKonfig
        Try
            dk.bez = Bez
            dk.ID = -999
            dk.sName = sName
            dk.ToRefresh = 0
            dk.history = 0
            Select Case valtyp
                Case clsDataKonfig.DataKonfigTyp._Bool
                    dk.lastvaluebool(True, 1) = Integer.Parse(Value)
                    dk.valuetyp = clsDataKonfig.DataKonfigTyp._Bool
                Case clsDataKonfig.DataKonfigTyp._Integer
                    dk.lastvalueint(True, 1) = Long.Parse(Value)
                    dk.valuetyp = clsDataKonfig.DataKonfigTyp._Integer
                Case clsDataKonfig.DataKonfigTyp._nix
                    dk.lastvaluetext(True, 1) = Value
                    dk.valuetyp = clsDataKonfig.DataKonfigTyp._String
                Case clsDataKonfig.DataKonfigTyp._Numeric
                    dk.lastvaluenumeric(True, 1) = Double.Parse(Value)
                    dk.valuetyp = clsDataKonfig.DataKonfigTyp._Numeric
                Case clsDataKonfig.DataKonfigTyp._String
                    dk.lastvaluetext(True, 1) = Value
                    dk.valuetyp = clsDataKonfig.DataKonfigTyp._String
                Case clsDataKonfig.DataKonfigTyp._XAML
                    dk.lastvaluetext(True, 1) = Value
                    dk.valuetyp = clsDataKonfig.DataKonfigTyp._XAML
                Case clsDataKonfig.DataKonfigTyp._DateTime
                    dk.lastvaluedatetime(True, 1) = DateTime.Parse(Value)
                    dk.valuetyp = clsDataKonfig.DataKonfigTyp._DateTime
            End Select
            _Cache.DKCacheAdd(dk, False)
        Catch ex As Exception
            LogError(ex, True)
            dk = Nothing
        End Try
        Return dk
    End Function

    ''' <summary>
    ''' v1 is the running version and v2 is the one from the tag. For example, Less with 2.3 against
    ''' 2.4 is true. An operator outside the six cases gives False, so the section is not shown as
    ''' is.
    ''' </summary>
    Friend Shared Function CheckVersions(v1 As Version, v2 As Version, op As VersionCompareOperator, significantParts As Integer) As Boolean
        Select Case op
            Case VersionCompareOperator.Equal
                Return v1.IsEqualTo(v2, significantParts)
            Case VersionCompareOperator.NotEqual
                Return v1.IsNotEqualTo(v2, significantParts)
            Case VersionCompareOperator.Greater
                Return v1.IsGreaterThan(v2, significantParts)
            Case VersionCompareOperator.GreaterOrEqual
                Return v1.IsGreaterOrEqualThan(v2, significantParts)
            Case VersionCompareOperator.Less
                Return v1.IsLessThan(v2, significantParts)
            Case VersionCompareOperator.LessOrEqual
                Return v1.IsLessOrEqualThan(v2, significantParts)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The doubled braces escape the literal {DynamicResource ...} markup from String.Format. The
    ''' operator shown is the first string the extension returns for it, or "" if there is none. For
    ''' example, required 2.4 with "&gt;=" and current 2.3.1 renders "Required: &gt;=2.4" and
    ''' "Current: 2.3.1".
    ''' </summary>
    Friend Shared Function CreateWrongVersionContainer(currentVersion As Version, requiredVersion As Version, Optional compareOperator As VersionCompareOperator = VersionCompareOperator.GreaterOrEqual) As String
        Dim operatorStrings = VersionCompareOperatorStringExtension.GetVersionOperator(compareOperator)
        Dim operatorString As String = If(operatorStrings IsNot Nothing AndAlso operatorStrings.Length > 0, operatorStrings(0), "")
        Return String.Format("<!-- autogenerated control -->
<Border
            Margin=""5""
            Background=""{{DynamicResource MahApps.Brushes.ThemeBackground}}""
            BorderBrush=""{{DynamicResource MahApps.Brushes.Accent}}""
            BorderThickness=""2""
            CornerRadius=""5"">
            <StackPanel HorizontalAlignment=""Center"" VerticalAlignment=""Center"">
                <TextBlock FontWeight=""bold"" Text=""Wrong version"" Foreground=""{{DynamicResource MahApps.Brushes.IdealForeground}}""/>
                <TextBlock Text=""Required: {0}{1}"" Foreground=""{{DynamicResource MahApps.Brushes.IdealForeground}}"" />
                <TextBlock Text=""Current: {2}"" Foreground=""{{DynamicResource MahApps.Brushes.IdealForeground}}"" />
            </StackPanel>
        </Border>", operatorString, requiredVersion, currentVersion)
    End Function

End Class
