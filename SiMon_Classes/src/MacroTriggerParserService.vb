''' <summary>
''' Collects the trigger names of a macro or macro template from several sources and merges them
''' into one list. For a template, the sources are the 'TriggerDK: header line of its code, its
''' parameter values 1 to 10 and, optionally, the non-placeholder trigger inputs in its metadata.
''' For a macro, it first gathers its own header and parameters. It then finds its template in the
''' cache, either through refMacroVorlage or through the template named in the macro's metadata, and
''' adds the template's triggers. On the metadata route it also maps the template's placeholder
''' trigger inputs through the macro's Replaces metadata and appends the macro's own trigger DKs.
''' The public GetTriggers overloads remove duplicates, HasTriggers reports whether any source gave
''' a result, and the only shared state is the injected cache, which is only read here.
''' </summary>
Public Class MacroTriggerParserService
    Implements IMacroTriggerParserService

    Private ReadOnly _Cache As clsCacheBase

    Public Sub New(cache As clsCacheBase)
        _Cache = cache
    End Sub

    Public Function HasTriggers(item As clsMacro) As Boolean Implements IMacroTriggerParserService.HasTriggers
        ' Passing Nothing is fine because the ByRef list is replaced inside; the result is true
        ' when any source yields at least one entry, duplicates included.
        Return TryGetTriggers(item, Nothing)
    End Function

    Public Function HasTriggers(item As clsMacroVorlage) As Boolean Implements IMacroTriggerParserService.HasTriggers
        ' The explicit True includes the template's metadata input triggers in the check.
        Return TryGetTriggers(item, Nothing, True)
    End Function


    Public Function GetTriggers(item As clsMacro) As List(Of String) Implements IMacroTriggerParserService.GetTriggers
        Dim triggers As New List(Of String)
        If TryGetTriggers(item, triggers) Then
            ' Distinct keeps the first occurrence of each name, so the source order built by
            ' TryGetTriggers survives: code header, parameters, template, then macro metadata.
            Return triggers.Distinct.ToList()
        Else
            Return New List(Of String)
        End If
    End Function

    Public Function GetTriggers(item As clsMacroVorlage) As List(Of String) Implements IMacroTriggerParserService.GetTriggers
        Dim triggers As New List(Of String)
        If TryGetTriggers(item, triggers, True) Then
            Return triggers.Distinct.ToList()
        Else
            Return New List(Of String)
        End If
    End Function

    Public Function GetTriggers(itemName As String,
                                macroType As ManualMacroInvokeType) As List(Of String) _
                                                                    Implements IMacroTriggerParserService.GetTriggers
        Select Case macroType
            Case ManualMacroInvokeType.macro
                ' The name match is ordinal and case-sensitive and takes the first cached macro;
                ' no match, or any other invoke type, falls through to an empty list.
                Dim macro = _Cache.CachedMacros.FirstOrDefault(Function(x) String.Equals(x.sName, itemName))
                If macro IsNot Nothing Then Return GetTriggers(macro)

            Case ManualMacroInvokeType.macrovorlage
                Dim macrovorlage = _Cache.CachedMacroVorlagen.FirstOrDefault(Function(x) String.Equals(x.sName, itemName))
                If macrovorlage IsNot Nothing Then Return GetTriggers(macrovorlage)

        End Select
        Return New List(Of String)
    End Function

    Friend Function TryGetTriggers(item As clsMacro,
                                   ByRef resultItems As List(Of String)) As Boolean

        ' The caller's list is always replaced, so anything passed in is discarded.
        resultItems = New List(Of String)

        Dim triggersSelfItem As List(Of String) = GetTriggersFromCode(item)
        Dim triggersParamNames As List(Of String) = GetTriggersFromParamNames(item)

        Dim triggerMetaMacro As New List(Of String)
        Dim triggerMetaMacroVorlage As New List(Of String)

        Dim macrovorlagename As String = item.refMacroVorlage
        ' With a template reference, only the template's code and parameter triggers are added
        ' (meta triggers off); without one, the template name comes from the macro's metadata, and
        ' template meta triggers plus mapped placeholder inputs are added as well.
        If Not String.IsNullOrWhiteSpace(macrovorlagename) Then
            Dim macroVorlage As clsMacroVorlage = _Cache.CachedMacroVorlagen.FirstOrDefault(Function(x) String.Equals(x.sName, macrovorlagename))
            If macroVorlage IsNot Nothing Then
                'Get triggers from macro template code
                TryGetTriggers(macroVorlage, triggerMetaMacroVorlage, False)
            End If
        Else
            Dim metaDataParser As New clsMacroMetaDataParser(item, True)
            Dim metadata As clsMacroMetaData = Nothing
            If metaDataParser.TryGetFullMetaData(metadata) Then
                ' When the metadata can't be read, macrovorlagename keeps its blank value for the
                ' lookup below.
                macrovorlagename = metadata.MacroTemplate
            End If
            Dim macroVorlage As clsMacroVorlage = _Cache.CachedMacroVorlagen.FirstOrDefault(Function(x) String.Equals(x.sName, macrovorlagename))
            If macroVorlage IsNot Nothing Then
                'Get triggers from macro template code
                TryGetTriggers(macroVorlage, triggerMetaMacroVorlage)

                'Get triggers from macro template input DKs
                Dim inputNames = GetTemplateInputIOTriggerInputs(macroVorlage)

                ' The placeholder input names from the template are the keys looked up in this
                ' macro's Replaces map.
                TryGetMacroMetaTriggers(item, inputNames, triggerMetaMacro)
            End If
        End If

        ' The order of these AddRange calls sets the order of the merged list, which Distinct in
        ' GetTriggers preserves.
        resultItems.AddRange(triggersSelfItem)
        resultItems.AddRange(triggersParamNames)
        resultItems.AddRange(triggerMetaMacroVorlage)
        resultItems.AddRange(triggerMetaMacro)

        Return resultItems.Count > 0
    End Function

    ''' <summary>
    ''' Resolves template placeholder inputs to the names this macro supplies, e.g. placeholder
    ''' "In1" with Replaces entry In1 as Input "Sensor.A" adds "Sensor.A", while an Output entry or
    ''' a missing entry adds nothing; MacroTriggerDKs are then appended regardless. Unlike the
    ''' clsMacro TryGetTriggers, a supplied list is appended to rather than replaced.
    ''' </summary>
    Friend Function TryGetMacroMetaTriggers(item As clsMacro, templateInputs As List(Of String), ByRef resultItems As List(Of String)) As Boolean
        If resultItems Is Nothing Then resultItems = New List(Of String)

        Dim metaDataParser As New clsMacroMetaDataParser(item, True)
        Dim metadata As clsMacroMetaData = metaDataParser.GetFullMetaData()

        ' Without metadata, nothing is added, not even the trigger DKs.
        If metadata Is Nothing Then Return False

        Dim instanceDks As List(Of String) = metadata.MacroTriggerDKs
        Dim mapToTemplateInputs As Dictionary(Of String, clsMacroReplacesMetaData) = metadata.Replaces


        For Each templateInput In templateInputs
            Dim mappedToTemplateInput As clsMacroReplacesMetaData = Nothing
            If mapToTemplateInputs.TryGetValue(templateInput, mappedToTemplateInput) Then
                Select Case mappedToTemplateInput.InputType
                    Case ReplacesInputOutputType.Input
                        resultItems.Add(mappedToTemplateInput.Value)

                    Case ReplacesInputOutputType.Output
                        Continue For
                End Select
            End If
        Next

        resultItems.AddRange(instanceDks)

        Return resultItems.Count > 0
    End Function

    Friend Function TryGetTriggers(item As clsMacroVorlage,
                                   ByRef resultItems As List(Of String),
                                   Optional checkMetaTriggers As Boolean = True) As Boolean
        ' Entries are appended to a supplied list; only a Nothing list is created fresh.
        If resultItems Is Nothing Then resultItems = New List(Of String)

        'Get triggers from code
        Dim triggersSelfItem As List(Of String) = GetTriggersFromCode(item)
        Dim triggersParamNames As List(Of String) = GetTriggersFromParamNames(item)

        Dim metaTriggers As New List(Of String)

        If checkMetaTriggers Then
            Dim metaDataParser As New clsMacroTemplateMetaDataParser(item, True)
            Dim metadata As clsMacroTemplateMetaData = Nothing

            If metaDataParser.TryGetFullMetaData(metadata) Then
                If metadata IsNot Nothing Then
                    'Triggers from Inputs
                    For Each inputDk In metadata.InputDKs
                        ' Only inputs flagged as trigger and not placeholder count here, and blank
                        ' SNames are dropped; placeholders are resolved per macro through
                        ' GetTemplateInputIOTriggerInputs instead.
                        If Not inputDk.IsTrigger OrElse inputDk.IsPlaceholder Then
                            Continue For
                        Else
                            Dim triggerWord As String = inputDk.SName
                            If Not String.IsNullOrWhiteSpace(triggerWord) Then
                                metaTriggers.Add(triggerWord)
                            End If

                        End If

                    Next
                End If
            End If
        End If

        resultItems.AddRange(triggersSelfItem)
        resultItems.AddRange(triggersParamNames)
        resultItems.AddRange(metaTriggers)

        ' Checks the three new lists rather than resultItems, so entries already in a supplied
        ' list don't make the result true.
        Return triggersSelfItem.Any OrElse triggersParamNames.Any OrElse metaTriggers.Any
    End Function

    ''' <summary>
    ''' Applies the opposite placeholder filter to the check in TryGetTriggers: only inputs that are
    ''' both trigger and placeholder qualify, and their PName, not SName, is returned to match a
    ''' macro's Replaces keys. If the metadata can't be read, the list is empty.
    ''' </summary>
    Friend Function GetTemplateInputIOTriggerInputs(item As clsMacroVorlage) As Object
        Dim outputitems As New List(Of String)

        Dim metaDataparser As New clsMacroTemplateMetaDataParser(item, True)
        Dim metaData As clsMacroTemplateMetaData = Nothing

        If metaDataparser.TryGetFullMetaData(metaData) Then
            If metaData IsNot Nothing Then
                'Triggers from Inputs
                For Each inputDk In metaData.InputDKs
                    If Not inputDk.IsTrigger OrElse Not inputDk.IsPlaceholder Then
                        Continue For
                    Else
                        outputitems.Add(inputDk.PName)
                    End If

                Next
            End If
        End If

        Return outputitems

    End Function


    Friend Function GetTriggersFromCode(item As clsMacro) As List(Of String)
        Return GetTriggersFromCode(item.MacroText)
    End Function

    Friend Function GetTriggersFromCode(item As clsMacroVorlage) As List(Of String)
        Return GetTriggersFromCode(item.MacroText)
    End Function

    ''' <summary>
    ''' Only a header on the very first line counts; e.g. "'TriggerDK: b, a ,b" followed by a line
    ''' feed gives "a", "b": the text is split on commas, trimmed, blanks and repeats are dropped,
    ''' and the rest is sorted. The prefix match is case-sensitive.
    ''' </summary>
    Friend Function GetTriggersFromCode(code As String) As List(Of String)
        Dim outputitems As New List(Of String)

        Dim unique As New HashSet(Of String)

        If String.IsNullOrWhiteSpace(code) Then Return outputitems

        'If not a triggerDk macro then there's nothing left to do
        Const triggerDKStart As String = "'TriggerDK:"

        If Not code.StartsWith(triggerDKStart) Then Return outputitems

        'Extract and then validate the contents of the triggerDK line
        Dim triggerDKLineEndIndex As Integer = code.IndexOf(vbLf)

        ' Code with no line feed at all yields nothing, even when it is only a header line.
        If triggerDKLineEndIndex = -1 Then Return outputitems

        Dim triggerDKline As String = code.Substring(0, triggerDKLineEndIndex)

        ' A CR before the LF stays in the last word until Trim removes it below.
        Dim triggerWordList As String = triggerDKline.Substring(triggerDKStart.Length)

        Dim triggerWords As String() = triggerWordList.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)

        If triggerWords Is Nothing OrElse triggerWords.Length = 0 Then Return outputitems

        For Each triggerWord In triggerWords
            Dim tempTrigger As String = triggerWord.Trim()
            If tempTrigger.Length = 0 OrElse unique.Contains(tempTrigger) Then Continue For

            unique.Add(tempTrigger)
        Next

        outputitems.AddRange(unique.OrderBy(Function(x) x))
        Return outputitems
    End Function

    Friend Function GetTriggersFromParamNames(item As clsMacro) As List(Of String)
        Dim outputItems As New List(Of String)

        'Triggers from Inputs
        For IntCount = 1 To 10
            ' Positions 1 through 10 are read; blank values are skipped, and duplicates and
            ' positional order are kept.
            Dim paramName As String = item.GetParamValue(IntCount)
            If String.IsNullOrWhiteSpace(paramName) Then
                Continue For
            Else
                outputItems.Add(paramName)
            End If

        Next

        Return outputItems
    End Function

    Friend Function GetTriggersFromParamNames(item As clsMacroVorlage) As List(Of String)
        Dim outputItems As New List(Of String)

        'Triggers from Inputs
        For IntCount = 1 To 10
            ' The same position scan as for macros, applied to the template's parameters.
            Dim paramName As String = item.GetParamValue(IntCount)
            If String.IsNullOrWhiteSpace(paramName) Then
                Continue For
            Else
                outputItems.Add(paramName)
            End If

        Next

        Return outputItems
    End Function

End Class
