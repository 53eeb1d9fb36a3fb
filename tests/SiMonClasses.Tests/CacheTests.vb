''' <summary>
''' Checks clsCacheBase's own logic through the proxy cache from TestCache. It covers the export and
''' import round trip through a temp folder with and without encryption, filling collections from a
''' compressed websocket payload, splitting real-time value strings, XAML placeholder replacement
''' with both replacer classes, and collecting macro triggers. ExportSample builds one source cache
''' and one export folder, which both import tests read back. StartImport has to be told whether the
''' folder is plain and given the password the files were written with.
''' </summary>
Public Class CacheTests

    Private Shared Function Key(password As String) As CryptWithSalt
        ' The salt is the cache's own AES_Salt, because StartImport only receives the password
        ' "pw". The tests expect it to derive the same key from that password.
        Return New CryptWithSalt(SecureStrings.ConvertToSecureString(password), clsCacheBase.AES_Salt)
    End Function

    ''' <summary>
    ''' Exports users, schemas, system values and data points of one cache into a temp folder.
    ''' </summary>
    Private Shared Function ExportSample(encrypter As CryptWithSalt) As String
        Dim source = NewCache()
        Dim user As New clsUser With {.Benutzername = "anna", .startupSchema = "Main"}
        user.SetPassword("secret")
        source.CachedUser.Add(user)
        source.CachedSchemaXAML.Add(New clsSchemaXAML With {.sName = "Main", .bXAML = "<Grid/>"})
        source.AddOrChangeXNSystem("IName", "Host1")
        ' Temp is an integer data point that keeps only its last value. Level is numeric, with a
        ' unit and a lastvaluenumeric, so the round trip shows that typed fields come back as well
        ' as the text value.
        source.DKCacheAdd(IntegerDK("Temp", "21"))
        Dim level As New clsDataKonfig With {.sName = "Level", .valuetyp = clsDataKonfig.DataKonfigTyp._Numeric, .Einheit = "m"}
        level.lastvaluenumeric = 21.5
        source.DKCacheAdd(level)
        ' A data point with an empty name is exported too; the import tests expect the round trip
        ' not to fail on it.
        source.DKCacheAdd(New clsDataKonfig With {.sName = ""})
        Dim folder = NewTempFolder()
        source.ExportUsers(folder, encrypter)
        source.ExportSchemas(folder, myEncrypter:=encrypter)
        source.ExportXNSYSTEM(folder, encrypter)
        source.ExportDataKonfigs(folder, encrypter)
        Return folder
    End Function

    ''' <summary>
    ''' The three cases are plain export, encrypted export, and plain export into a cache that
    ''' already holds the same data points.
    ''' </summary>
    <Theory>
    <InlineData(False, False)>
    <InlineData(True, False)>
    <InlineData(False, True)>
    Public Sub ExportThenStartImport_BringsBackEveryEntry(encrypt As Boolean, holdsTheDataPoints As Boolean)
        ' Pins the culture so that writing and reading 21.5 does not depend on the machine running
        ' the test.
        CultureInfo.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
        Dim folder = ExportSample(If(encrypt, Key("pw"), Nothing))
        ' The user name is readable in Benutzer.txt only when the export was not encrypted.
        Assert.Equal(Not encrypt, File.ReadAllText(Path.Combine(folder, "Benutzer.txt")).Contains("anna"))

        Dim target = NewCache()
        ' Here Temp already holds "0" and Level has no unit, so the assertions below can only pass
        ' if the import overwrites existing entries instead of skipping them.
        If holdsTheDataPoints Then
            target.DKCacheAdd(IntegerDK("Temp", "0"))
            target.DKCacheAdd(New clsDataKonfig With {.sName = "Level", .valuetyp = clsDataKonfig.DataKonfigTyp._Numeric})
        End If
        Dim failed As String = ""
        ' The second argument says whether the folder is plain. failed is filled with the name of
        ' a module that could not be imported and must stay empty here.
        Assert.True(target.StartImport(folder, Not encrypt, "pw", Nothing, failed))
        Assert.Equal("", failed)
        Dim user = Assert.Single(target.CachedUser)
        Assert.Equal("Main", user.startupSchema)
        ' After import, Passwort is expected to hold the hash bytes joined by spaces, not the
        ' original password.
        Assert.Equal(String.Join(" ", user.PasswortHash), user.Passwort)
        Assert.Equal("<Grid/>", Assert.Single(target.CachedSchemaXAML).bXAML)
        Assert.Equal("Host1", target.GetXNSystemEntry("IName").WERTTEXT)
        Assert.Equal("21", target.NewDKCacheDictionary("Temp").LastValue)
        Dim level = target.NewDKCacheDictionary("Level")
        Assert.Equal(clsDataKonfig.DataKonfigTyp._Numeric, level.valuetyp)
        Assert.Equal("m", level.Einheit)
        Assert.Equal(21.5, level.lastvaluenumeric)
    End Sub

    <Fact>
    Public Sub StartImport_WithAWrongPassword_NamesTheFirstModuleAndImportsNothing()
        Dim folder = ExportSample(Key("pw"))
        Dim target = NewCache()
        Dim failed As String = ""
        ' With the wrong password the import stops, names "Schemas" as the module that failed, and
        ' leaves both the schema and user collections empty.
        Assert.False(target.StartImport(folder, False, "wrong", Nothing, failed))
        Assert.Equal("Schemas", failed)
        Assert.Empty(target.CachedSchemaXAML)
        Assert.Empty(target.CachedUser)
    End Sub

    <Fact>
    Public Sub FillCacheFromWebsocket_FillsCollectionsFromCompressedPayload()
        ' Each key ("datenpunkte", "benutzer", "macros") holds its collection serialised and
        ' compressed, the same form SerialiseAndCompress produces for the viewer's payload.
        Dim data As New JObject From {
            {"datenpunkte", SerialiseAndCompress(New ObservableCollection(Of clsDataKonfig) From {IntegerDK("Hall.Temp", "21")})},
            {"benutzer", SerialiseAndCompress(New ObservableCollection(Of clsUser) From {New clsUser With {.Benutzername = "anna"}})},
            {"macros", SerialiseAndCompress(New ObservableCollection(Of clsMacro) From {New clsMacro With {.sName = "m", .paramName01 = "Hall.Temp"}})}
        }
        Dim cache = NewCache()
        clsCacheBase.FillCacheFromWebsocket(cache, data)

        Dim dk = cache.NewDKCacheDictionary("Hall.Temp")
        Assert.Equal("21", dk.LastValue)
        ' A name containing '.' is also found by the X lookup with '%' in its place, and both
        ' lookups return the same instance.
        Assert.Same(dk, cache.NewDKCacheDictionaryX("Hall%Temp"))
        Assert.Equal("anna", Assert.Single(cache.CachedUser).Benutzername)
        Assert.Equal("Hall.Temp", Assert.Single(cache.CachedMacros).paramName01)
    End Sub

    <Fact>
    Public Sub ParseRealTimeDK_FindsTheDKAndSplitsValueAndDate()
        Dim cache = NewCache()
        Dim dk As clsDataKonfig = Nothing, value As String = Nothing, stamp As Date, parts As String() = Nothing
        ' Parsing fails as long as the named data point is not in the cache.
        Assert.False(WebsocketDKParser.ParseRealTimeDK("Temp|1", cache, dk, value, stamp, parts))
        cache.DKCacheAdd(IntegerDK("Temp", "0"))

        ' Everything between the first and the last '|' is the value, so "a|b" keeps its inner
        ' separator. The last part is the stamp, read with the day before the month.
        Assert.True(WebsocketDKParser.ParseRealTimeDK("Temp|a|b|01.05.2024 10:30:00", cache, dk, value, stamp, parts))
        Assert.Same(cache.NewDKCacheDictionary("Temp"), dk)
        Assert.Equal("a|b", value)
        Assert.Equal(New Date(2024, 5, 1, 10, 30, 0), stamp)
        Assert.False(WebsocketDKParser.ParseRealTimeDK("Unknown|1", cache, dk, value, stamp, parts))
    End Sub

    <Theory>
    <InlineData(GetType(DefaultXamlReplacer))>
    <InlineData(GetType(RegexXamlReplacer))>
    Public Sub ReplaceAll_ResolvesVersionDKAndUserTagsAndIncludes(replacerType As Type)
        Dim cache = NewCache()
        cache.DKCacheAdd(IntegerDK("Temp", "21"))
        cache.CachedSchemaXAML.Add(New clsSchemaXAML With {.sName = "Part", .bXAML = "<TextBlock Text=""[SDK:#IN#]""/>"})
        ' Both replacer types are created with the same constructor arguments: the cache and the
        ' user name that $USERTAG$ becomes.
        Dim replacer As XamlReplacer = Activator.CreateInstance(replacerType, cache, "anna")

        ' Traced with the last argument 1: the >=1.0 block keeps <V/> and its trailing space, each
        ' <1.0 block drops <Old/> and keeps its ELSE part <New/>, and $|SimonDK:Temp|$ becomes the
        ' value 21. Then [SDK:Temp] becomes [Temp], an unknown name becomes the not-found marker,
        ' and the Part include is inlined with #IN# swapped for Temp. The Missing include is
        ' removed and reported as an error.
        Dim result = replacer.ReplaceAll("<Grid><!-- @VIEWERVERSION >=1.0 <V/> @VIEWERVERSION --><!-- @VIEWERVERSION <1.0 <Old/> @VIEWERVERSION --><New/><!-- @VIEWERVERSION ELSE -->" &
                                         "<!-- @VIEWERVERSION <1.0 <Old/> @VIEWERVERSION --><New/><!-- @VIEWERVERSION ELSE -->$|SimonDK:Temp|$ [SDK:Temp] [SDK:Nope] $USERTAG$" &
                                         "<SimonVis:simonInclude IncludeSchema=""Part"" ReplaceTag=""#IN#|Temp""/>" &
                                         "<SimonVis:simonInclude IncludeSchema=""Missing""/></Grid>", 1)

        Assert.Equal("<Grid><V/> <New/><New/>21 [Temp] [@xNetViewerDkNotFound] anna<TextBlock Text=""[Temp]""/></Grid>", result.Replacement)
        Assert.Contains("Schema Missing does not exist.", replacer.GetErrorMessages())
    End Sub

    <Fact>
    Public Sub GetTriggers_CollectsHeaderParamsTemplateAndMetaData()
        Dim cache = NewCache()
        cache.CachedMacroVorlagen.Add(New clsMacroVorlage With {.sName = "T", .MacroText = "'TriggerDK:TT" & vbLf, .paramName01 = "TP"})
        cache.CachedMacroVorlagen.Add(New clsMacroVorlage With {.sName = "T2", .MacroText =
            "'MetaData:{""InputDKs"":[{""PName"":""in1"",""IsTrigger"":true,""IsPlaceholder"":true},{""SName"":""Fixed"",""IsTrigger"":true}]}"})
        cache.CachedMacros.Add(New clsMacro With {.sName = "m", .MacroText = "'TriggerDK: B, A,,A" & vbCrLf & "x", .paramName01 = "P1", .refMacroVorlage = "T"})
        Dim service As New MacroTriggerParserService(cache)

        ' Macro m's own header "B, A,,A" yields A then B, with the blank and the repeated entry
        ' dropped. Then come its parameter P1, template T's header trigger TT, and T's parameter
        ' TP.
        Assert.Equal({"A", "B", "P1", "TT", "TP"}, service.GetTriggers("m", ManualMacroInvokeType.macro))
        Dim fromMetaData As New clsMacro With {.sName = "m2", .MacroText =
            "'MetaData:{""MacroTemplate"":""T2"",""MacroTriggerDKs"":[""Own""],""Replaces"":{""in1"":{""InputType"":""Input"",""Value"":""Real1""}}}"}
        ' From metadata, template T2's fixed input comes first, then the placeholder in1 resolved
        ' through Replaces to Real1, then the macro's own MacroTriggerDKs entry.
        Assert.Equal({"Fixed", "Real1", "Own"}, service.GetTriggers(fromMetaData))
        Assert.False(service.HasTriggers(New clsMacro With {.sName = "none", .MacroText = "x"}))
    End Sub

End Class
