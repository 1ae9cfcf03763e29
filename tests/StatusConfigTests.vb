Imports PatternType = VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig.ColumnDefinition.ColumnMatchingPatternType
Imports FormatType = VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig.ColumnDefinitionCellFormat.CellFormatPatternType

Public Class ColumnDefinitionTests

    ''' <summary>
    ''' The default column cuts the "[Rf:...]" result out of a ProcessResultMsg cell.
    ''' </summary>
    <Fact>
    Public Sub DefaultColumnExtractsResultCategory()
        Dim column As New ColumnDefinition
        Assert.Equal("[ProcessResultMsg] -> [Rf.Res.]", column.ToString())
        ' In ResultCategoryMatch mode the search string, "Rf" by default, sits between "\[" and
        ' ":", followed by a lazy named group up to the next "]". The ".*" at both ends makes
        ' Regex.Replace swap the whole message for the group.
        Assert.Equal(".*\[Rf:(?<result>.*?)\].*", column.ResultingRegExPattern)
        Assert.Equal("${result}", column.ResultingReplacement)
        ' "[Wt:3]" fails because its key differs, so the leading ".*" runs on to "[Rf:". The group
        ' takes "12.5" and the trailing ".*" eats " done", leaving only "12.5".
        Assert.Equal("12.5", Regex.Replace("Check [Wt:3] [Rf:12.5] done", column.ResultingRegExPattern, column.ResultingReplacement))
    End Sub

    <Fact>
    Public Sub SwitchToRegularExpressionCarriesTheGeneratedPatternOver()
        Dim column As New ColumnDefinition
        ' The generated pattern is captured first because the switch overwrites SearchPattern with
        ' it.
        Dim generated = column.ResultingRegExPattern
        column.MatchingPatternType = PatternType.RegularExpression
        ' After the switch, SearchPattern and Replacement hold the previously generated strings,
        ' so the column keeps extracting the same value.
        Assert.Equal(generated, column.SearchPattern)
        Assert.Equal(generated, column.ResultingRegExPattern)
        Assert.Equal("${result}", column.Replacement)
        Assert.Equal("${result}", column.ResultingReplacement)

        ' RegularExpression uses both strings as they are, rebuilt on each change.
        column.SearchPattern = "(?<n>\d+)x"
        column.Replacement = "${n}"
        Assert.Equal("(?<n>\d+)x", column.ResultingRegExPattern)
        Assert.Equal("${n}", column.ResultingReplacement)

        ' A change of type rebuilds both; the search string's control characters are escaped.
        column.MatchingPatternType = PatternType.ResultCategoryMatch
        ' Switching back treats the old regex as a literal key, so its metacharacters get
        ' backslashes. Replacement keeps "${n}", but ResultingReplacement returns to "${result}"
        ' because it follows the type, not Replacement.
        Assert.Equal(".*\[\(\?<n>\\d\+\)x:(?<result>.*?)\].*", column.ResultingRegExPattern)
        Assert.Equal("${result}", column.ResultingReplacement)

        ' With an empty search string nothing is carried over on the switch: SearchPattern,
        ' Replacement and the resulting pattern all stay empty.
        Dim empty As New ColumnDefinition With {.SearchPattern = ""}
        empty.MatchingPatternType = PatternType.RegularExpression
        Assert.Equal("", empty.SearchPattern)
        Assert.Equal("", empty.Replacement)
        Assert.Equal("", empty.ResultingRegExPattern)
    End Sub

End Class

Public Class ColumnDefinitionCellFormatTests

    ''' <summary>
    ''' The default rule colours cells containing "OK" black on light green.
    ''' </summary>
    <Fact>
    Public Sub DefaultFormatMatchesOk()
        Dim format As New ColumnDefinitionCellFormat
        Assert.Equal("[OK] = Black on LightGreen", format.ToString())
        Assert.Equal(".*OK.*", format.ResultingRegExPattern)
        Assert.True(Regex.IsMatch("Result OK", format.ResultingRegExPattern))
        Assert.False(Regex.IsMatch("Result failed", format.ResultingRegExPattern))
    End Sub

    <Fact>
    Public Sub PatternTypesBuildTheirRegExAndChangesRebuild()
        ' Each metacharacter, and also "," and "-", gets a backslash before the text is wrapped in
        ' ".*", so the rule matches the literal text anywhere.
        Dim format As New ColumnDefinitionCellFormat With {.ContentMatchingPattern = "\^$()[]{}|.,+-*?"}
        Assert.Equal(".*\\\^\$\(\)\[\]\{\}\|\.\,\+\-\*\?.*", format.ResultingRegExPattern)

        format.MatchingPatternType = FormatType.Wildcard
        format.ContentMatchingPattern = "A?*.txt"
        ' "?" becomes ".", "*" becomes ".*" and "." is escaped, with no ".*" wrapping. For
        ' "AB12.txt": A, then B for ".", then "12" for ".*", then "\.txt". The pattern is
        ' unanchored.
        Assert.Equal("A..*\.txt", format.ResultingRegExPattern)
        Assert.Matches(format.ResultingRegExPattern, "AB12.txt")

        format.MatchingPatternType = FormatType.RegularExpression
        ' RegularExpression takes the pattern unchanged, and the type change alone triggers the
        ' rebuild.
        Assert.Equal("A?*.txt", format.ResultingRegExPattern)
    End Sub

End Class

Public Class ColumnDefinitionsXmlTests

    ''' <summary>
    ''' Definitions and their formats come back from XML, colours through their Html strings.
    ''' </summary>
    <Fact>
    Public Sub XmlRoundTripKeepsDefinitionsAndColours()
        Dim column As New ColumnDefinition With {.ColumnHeader = "Mass", .SearchPattern = "M", .MatchCaseSensitive = True}
        column.MatchingPatternType = PatternType.RegularExpression
        column.CellFormats.Add(New ColumnDefinitionCellFormat With {
            .MatchingPatternType = FormatType.Wildcard, .ContentMatchingPattern = "1*",
            .ForegroundColor = Color.Red, .BackgroundColor = Color.FromArgb(1, 2, 3)})
        column.CellFormats.Add(New ColumnDefinitionCellFormat)
        Dim definitions As New ColumnDefinitions From {column}

        Dim serializer As New XmlSerializer(GetType(ColumnDefinitions))
        Dim writer As New StringWriter
        serializer.Serialize(writer, definitions)
        Dim xml = writer.ToString()
        ' Known colours are written by name, others as "#RRGGBB", so FromArgb(1, 2, 3) becomes
        ' "#010203".
        Assert.Contains("<ForegroundColorHtml>Red</ForegroundColorHtml>", xml)
        Assert.Contains("<BackgroundColorHtml>#010203</BackgroundColorHtml>", xml)
        ' Derived patterns are not written, so after loading they must be rebuilt from the type
        ' and the search strings.
        Assert.DoesNotContain("Resulting", xml)

        Dim back = Assert.Single(DirectCast(serializer.Deserialize(New StringReader(xml)), ColumnDefinitions))
        Assert.Equal("[ProcessResultMsg] -> [Mass]", back.ToString())
        Assert.Equal(PatternType.RegularExpression, back.MatchingPatternType)
        Assert.True(back.MatchCaseSensitive)
        Assert.Equal(column.SearchPattern, back.SearchPattern)
        Assert.Equal(column.ResultingReplacement, back.ResultingReplacement)
        Assert.Equal(2, back.CellFormats.Count)
        Assert.Equal(FormatType.Wildcard, back.CellFormats(0).MatchingPatternType)
        ' The wildcard "1*" is rebuilt on load as "1.*".
        Assert.Equal("1.*", back.CellFormats(0).ResultingRegExPattern)
        ' Color equality also compares whether a colour is named, so the name "Red" must survive
        ' the round trip.
        Assert.Equal(Color.Red, back.CellFormats(0).ForegroundColor)
        Assert.Equal(Color.FromArgb(1, 2, 3), back.CellFormats(0).BackgroundColor)
        Assert.Equal("[OK] = Black on LightGreen", back.CellFormats(1).ToString())
    End Sub

End Class

Public Class PropertyGridTests

    ''' <summary>
    ''' Gets the type converter the way a property grid would, and returns property names in the
    ''' order that converter gives.
    ''' </summary>
    Private Shared Function GridNames(value As Object) As String()
        Dim converter = TypeDescriptor.GetConverter(value)
        Assert.True(converter.GetPropertiesSupported())
        Return converter.GetProperties(value).Cast(Of PropertyDescriptor)().Select(Function(p) p.Name).ToArray()
    End Function

    ''' <summary>
    ''' A grid expands the settings and lists their browsable properties in PropertyOrder.
    ''' </summary>
    <Fact>
    Public Sub GridListsBrowsablePropertiesInOrder()
        ' The colour Html strings are missing from these lists, which shows they are hidden from
        ' the grid while their Color counterparts are listed.
        Assert.Equal({"SourceColumnKey", "ColumnHeader", "MatchingPatternType", "MatchCaseSensitive", "SearchPattern",
                      "Replacement", "ResultingRegExPattern", "ResultingReplacement", "CellFormats"}, GridNames(New ColumnDefinition))
        Assert.Equal({"MatchingPatternType", "MatchCaseSensitive", "ContentMatchingPattern", "ResultingRegExPattern",
                      "ForegroundColor", "BackgroundColor"}, GridNames(New ColumnDefinitionCellFormat))
        Assert.Equal({"ObjectFilter", "AutoSelectObjects", "StartDateTimeSetNow"}, GridNames(New JobPlanerSettings))
    End Sub

End Class

Public Class JobPlanerSettingsTests

    ''' <summary>
    ''' "." and ".." read as their filters; other values as set.
    ''' </summary>
    <Fact>
    Public Sub ShorthandsExpand()
        Dim settings As New JobPlanerSettings With {.ObjectFilter = ".", .AutoSelectObjects = "."}
        Assert.False(settings.StartDateTimeSetNow)
        ' "." reads back as the preset object-type filter in both properties.
        Assert.Equal("ObjectType='UGMASTER'", settings.ObjectFilter)
        Assert.Equal("ObjectType='UGMASTER'", settings.AutoSelectObjects)
        settings.AutoSelectObjects = ".."
        ' ".." reads as a reference to ObjectFilter, not a copy of its value.
        Assert.Equal("=ObjectFilter", settings.AutoSelectObjects)
        settings.ObjectFilter = "Name LIKE 'A%'"
        settings.AutoSelectObjects = "..."
        Assert.Equal("Name LIKE 'A%'", settings.ObjectFilter)
        ' Only "." and ".." are shorthands: "..." and a real query are returned unchanged.
        Assert.Equal("...", settings.AutoSelectObjects)
    End Sub

    ''' <summary>
    ''' The converter a grid finds for the settings gives the summary line.
    ''' </summary>
    <Fact>
    Public Sub ConverterGivesSummaryLine()
        Dim settings As New JobPlanerSettings With {.ObjectFilter = ".", .AutoSelectObjects = ".."}
        Dim converter = TypeDescriptor.GetConverter(settings)
        Assert.IsType(Of JobPlanerSettingsConverter)(converter)
        ' Each part is written as "label:[value] - ", with the values expanded and a trailing
        ' separator after the last part.
        Assert.Equal("Obj.Filter:[ObjectType='UGMASTER'] - AutoSel:Obj.:[=ObjectFilter] - AutoStart Now:[False] - ", converter.ConvertToString(settings))
    End Sub

End Class
