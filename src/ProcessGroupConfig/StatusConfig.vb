' Defines configuration objects that are edited in a property grid and stored as XML.
' ColumnDefinition describes a derived column whose text is cut out of a source column with a
' regex and whose cells are coloured by a list of ColumnDefinitionCellFormat entries matched by
' substring, wildcard or regex. Both classes turn the user-entered pattern into a final regex on
' first read and cache it; each setter that feeds the cache clears it. Colours are kept out of the
' XML and round-trip through HTML-string companion properties. JobPlanerSettings holds SQL-WHERE
' filter text with '.' and '..' shorthands expanded on read, and JobPlanerSettingsConverter
' renders it as a one-line summary.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports System.Drawing.Design
Imports System.Linq
Imports System.Text
Imports System.Drawing

Namespace ProcessGroupConfig


#Region "ColumnsDefinition Classes"

<TypeConverter(GetType(PropertySorter))> _
Public Class ColumnDefinition
    <CategoryAttribute("Column Properties"), DescriptionAttribute("The Key of the source column"), PropertyOrderAttribute(10)> _
    Public Property SourceColumnKey As String
    <CategoryAttribute("Column Properties"), DescriptionAttribute("The header caption of the new column"), PropertyOrderAttribute(12)> _
    Public Property ColumnHeader As String
    <CategoryAttribute("Content Settings"), DescriptionAttribute("Select the ContentMatchingPattern Type to be used."), PropertyOrderAttribute(15)> _
    Public Property MatchingPatternType As ColumnMatchingPatternType
        Get
            Return MatchingPatternType_lp
        End Get
        Set(value As ColumnMatchingPatternType)
            ' When switching from ResultCategoryMatch to RegularExpression with a non-empty search
            ' pattern, the generated regex and replacement are copied into the editable fields
            ' first, so the column keeps matching the same way; e.g. "Rf" becomes
            ' ".*\[Rf:(?<result>.*?)\].*" with replacement "${result}". This must run before the
            ' type changes, because both builders branch on the current type.
            If MatchingPatternType_lp = ColumnMatchingPatternType.ResultCategoryMatch AndAlso _
                value = ColumnMatchingPatternType.RegularExpression AndAlso _
                Not String.IsNullOrEmpty(SearchPattern) Then
                SearchPattern = ResultingRegExPattern
                Replacement = ResultingReplacement
            End If
            ' Both caches are cleared because BuildRegExPattern and BuildReplacement both depend
            ' on the pattern type.
            resultingRegExPatternCache = Nothing 'clear the cache...
            resultingReplacementCache = Nothing
            MatchingPatternType_lp = value
        End Set
    End Property
    Private MatchingPatternType_lp As ColumnMatchingPatternType

    <CategoryAttribute("Content Settings"), DescriptionAttribute("If true, the matching will be done respecting the case sesitivity."), PropertyOrderAttribute(16)> _
    Public Property MatchCaseSensitive As Boolean
    <CategoryAttribute("Content Settings"), DescriptionAttribute("Regular expression which will be applied to the content of the source column cell"), PropertyOrderAttribute(30)> _
    Public Property SearchPattern As String
        Get
            Return SearchPattern_lp
        End Get
        Set(value As String)
            ' Only the pattern cache is cleared; the replacement does not depend on SearchPattern.
            resultingRegExPatternCache = Nothing 'clear the cache...
            SearchPattern_lp = value
        End Set
    End Property
    Private SearchPattern_lp As String = String.Empty

    <CategoryAttribute("Content Settings"), DescriptionAttribute("Template for the new cells content containing replacement patterns from the RegEx"), PropertyOrderAttribute(40)> _
    Public Property Replacement As String
        Get
            Return Replacement_lp
        End Get
        Set(value As String)
            ' Only the replacement cache is cleared; the regex pattern does not depend on
            ' Replacement.
            resultingReplacementCache = Nothing 'clear the cache...
            Replacement_lp = value
        End Set
    End Property
    Private Replacement_lp As String = String.Empty

    ''' <summary>
    ''' Nothing means not yet built; an empty string is a valid cached result, so it cannot serve as
    ''' the marker.
    ''' </summary>
    Private resultingRegExPatternCache As String = Nothing
    <CategoryAttribute("Content Settings"), DescriptionAttribute("Regular expression which will be applied to the content of the source column cell."), PropertyOrderAttribute(44)> _
    <XmlIgnore> _
    Public ReadOnly Property ResultingRegExPattern As String
        Get
            If resultingRegExPatternCache Is Nothing Then
                'calc and cache the resulting pattern:
                resultingRegExPatternCache = BuildRegExPattern()
            End If
            Return resultingRegExPatternCache
        End Get
    End Property
    ''' <summary>
    ''' In ResultCategoryMatch the search text is escaped including * and ?, so it matches
    ''' literally; for text "x [Rf:OK] y" and search "Rf" the lazy group captures "OK", stopping at
    ''' the first ']'. A Nothing SearchPattern would throw inside EscapeRegExControlChars.
    ''' </summary>
    Private Function BuildRegExPattern() As String
        Select Case MatchingPatternType
            Case ColumnMatchingPatternType.ResultCategoryMatch
                'build spec pattern to expect the "[SearchStr:Result]" format and cut out the result
                Return ".*\[" & ColumnDefinitionCellFormat.EscapeRegExControlChars(SearchPattern, True) & ":(?<result>.*?)\].*"
            Case ColumnMatchingPatternType.RegularExpression
                'use regex as is
                Return SearchPattern
        End Select
        ' Reached only for a type value outside the two enum members.
        Return String.Empty
    End Function


    Private resultingReplacementCache As String = Nothing
    <CategoryAttribute("Content Settings"), DescriptionAttribute("Template for the new cells content containing replacement patterns from the RegEx."), PropertyOrderAttribute(46)> _
    <XmlIgnore> _
    Public ReadOnly Property ResultingReplacement As String
        Get
            If resultingReplacementCache Is Nothing Then
                'calc and cache the resulting pattern:
                resultingReplacementCache = BuildReplacement()
            End If
            Return resultingReplacementCache
        End Get
    End Property
    ''' <summary>
    ''' In ResultCategoryMatch the Replacement property is ignored and the named group built by
    ''' BuildRegExPattern is returned.
    ''' </summary>
    Private Function BuildReplacement() As String
        Select Case MatchingPatternType
            Case ColumnMatchingPatternType.ResultCategoryMatch
                'build spec pattern to expect the "[SearchStr:Result]" format and cut out the result
                Return "${result}"
            Case ColumnMatchingPatternType.RegularExpression
                'use regex as is
                Return Replacement
        End Select
        Return String.Empty
    End Function


    <CategoryAttribute("Formatting"), DescriptionAttribute("Format definitions for the cells based on the content"), PropertyOrderAttribute(50)> _
    Public Property CellFormats As ColumnDefinitionCellFormats

    ''' <summary>
    ''' Defaults read ProcessResultMsg and extract the text between "[Rf:" and the next "]";
    ''' CellFormats starts as an empty list.
    ''' </summary>
    Public Sub New()
        SourceColumnKey = "ProcessResultMsg"
        ColumnHeader = "Rf.Res."
        MatchingPatternType = ColumnMatchingPatternType.ResultCategoryMatch
        MatchCaseSensitive = False
        SearchPattern = "Rf"
        Replacement = ""
        CellFormats = New ColumnDefinitionCellFormats
    End Sub
    Public Overrides Function ToString() As String
        Return String.Format("[{0}] -> [{1}]", SourceColumnKey, ColumnHeader)
    End Function

    Public Enum ColumnMatchingPatternType
        ResultCategoryMatch
        RegularExpression
    End Enum

End Class

Public Class ColumnDefinitionCellFormats
    Inherits List(Of ColumnDefinitionCellFormat)
End Class

<TypeConverter(GetType(PropertySorter))> _
Public Class ColumnDefinitionCellFormat

    <CategoryAttribute("Content Matching"), DescriptionAttribute("Select the ContentMatchingPattern Type to be used."), PropertyOrderAttribute(5)> _
    Public Property MatchingPatternType As CellFormatPatternType
        Get
            Return MatchingPatternType_lp
        End Get
        Set(value As CellFormatPatternType)
            ' This class has only the pattern cache, and it depends on the type, so it is cleared
            ' here.
            resultingRegExPatternCache = Nothing 'clear the cache...
            MatchingPatternType_lp = value
        End Set
    End Property
    Private MatchingPatternType_lp As CellFormatPatternType

    <DescriptionAttribute("If true, the matching will be done respecting the case sesitivity."), CategoryAttribute("Content Matching"), PropertyOrderAttribute(6)> _
    Public Property MatchCaseSensitive As Boolean

    <CategoryAttribute("Content Matching"), DescriptionAttribute("Substring, Wildcard or Regular expression which will be matched to the cells text. The format will be applied if the pattern matches."), PropertyOrderAttribute(10)> _
    Public Property ContentMatchingPattern As String
        Get
            Return ContentMatchingPattern_lp
        End Get
        Set(value As String)
            resultingRegExPatternCache = Nothing 'clear the cache...
            ContentMatchingPattern_lp = value
        End Set
    End Property
    Private ContentMatchingPattern_lp As String

    <CategoryAttribute("Content Matching"), DescriptionAttribute("The regular expression which will be finally used for the pattern matching."), PropertyOrderAttribute(15)> _
    <XmlIgnore> _
    Public ReadOnly Property ResultingRegExPattern As String
        Get
            If resultingRegExPatternCache Is Nothing Then
                'calc and cache the resulting pattern:
                resultingRegExPatternCache = BuildRegExPattern()
            End If
            Return resultingRegExPatternCache
        End Get
    End Property
    Private resultingRegExPatternCache As String = Nothing

    ''' <summary>
    ''' Substring wraps the escaped text in ".*", e.g. "a.b" gives ".*a\.b.*". Wildcard escapes
    ''' everything except * and ?, then turns them into ".*" and ".", so "Err*" gives "Err.*".
    ''' RegularExpression is used unchanged. An unknown type yields an empty string.
    ''' </summary>
    Private Function BuildRegExPattern() As String
        Dim pattern As New StringBuilder
        Select Case MatchingPatternType
            Case CellFormatPatternType.Substring
                pattern.Append(".*").Append(EscapeRegExControlChars(ContentMatchingPattern, True)).Append(".*")
            Case CellFormatPatternType.Wildcard
                'build regex by translating the wildcards
                pattern.Append(EscapeRegExControlChars(ContentMatchingPattern, False))
                'make wildcards:
                pattern = pattern.Replace("*", ".*")
                pattern = pattern.Replace("?", ".")
            Case CellFormatPatternType.RegularExpression
                'use regex as is
                pattern.Append(ContentMatchingPattern)
        End Select
        Return pattern.ToString
    End Function
    ''' <summary>
    ''' The capacity of twice the input length covers the worst case, where every character gains
    ''' one backslash. A Nothing input throws on input.Length.
    ''' </summary>
    Friend Shared Function EscapeRegExControlChars(input As String, Optional includingWildcards As Boolean = False) As String
        Dim result As New StringBuilder(input.Length * 2)
        result.Append(input)
        'first escape all known Control chars:
        result = result.Replace("\", "\\").Replace("^", "\^").Replace("$", "\$").Replace("(", "\(").Replace(")", "\)").Replace("[", "\[").Replace("]", "\]").Replace("{", "\{").Replace("}", "\}").Replace("|", "\|").Replace(".", "\.").Replace(",", "\,").Replace("+", "\+").Replace("-", "\-")
        ' Wildcard conversion passes False so * and ? survive for translation; substring and
        ' result-category matching pass True so they are literal.
        If includingWildcards Then
            result = result.Replace("*", "\*").Replace("?", "\?")
        End If
        Return result.ToString
    End Function

    ''' <summary>
    ''' Color values are kept out of the XML; they are written and read through the Html companion
    ''' properties instead.
    ''' </summary>
    <DescriptionAttribute("The foreground color of this format definition."), PropertyOrderAttribute(20)> _
    <XmlIgnore()> _
    <CategoryAttribute("Cell Format")> _
    Public Property ForegroundColor As Color

    <DescriptionAttribute("The background color of this format definition."), PropertyOrderAttribute(30)> _
    <XmlIgnore()> _
    <CategoryAttribute("Cell Format")> _
    Public Property BackgroundColor As Color

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    <Browsable(False)> _
    Public Property ForegroundColorHtml As String
        Get
            ' ColorTranslator.ToHtml gives a name for named colours, e.g. "Black" or "LightGreen",
            ' and "#RRGGBB" otherwise; FromHtml parses either form back.
            Return ColorTranslator.ToHtml(ForegroundColor)
        End Get
        Set(ByVal value As String)
            ForegroundColor = ColorTranslator.FromHtml(value)
        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Property BackgroundColorHtml As String
        Get
            Return ColorTranslator.ToHtml(BackgroundColor)
        End Get
        Set(ByVal value As String)
            BackgroundColor = ColorTranslator.FromHtml(value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults colour cells whose text contains "OK" black on light green.
    ''' </summary>
    Public Sub New()
        MatchingPatternType = CellFormatPatternType.Substring
        MatchCaseSensitive = False
        ContentMatchingPattern = "OK"
        ForegroundColor = Color.Black
        BackgroundColor = Color.LightGreen
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("[{0}] = {1} on {2}", ContentMatchingPattern, ForegroundColor.Name, BackgroundColor.Name)
    End Function


    Public Enum CellFormatPatternType
        Substring
        Wildcard
        RegularExpression
    End Enum

End Class

Public Class ColumnDefinitions
    Inherits List(Of ColumnDefinition)
End Class
#End Region

<TypeConverter(GetType(JobPlanerSettingsConverter))> _
Public Class JobPlanerSettings
    Inherits PropertySorter

    <PropertyOrderAttribute(10)>
    <DescriptionAttribute("Defines an (SQL-WHERE) filter for restricting the JobPlaner objectlist to a filtered subset" & vbNewLine & _
                          "Enter '.'  to use the filter:[ObjectType='UGMASTER']")> _
    Public Property ObjectFilter As String
        Get
            ' The '.' shorthand is written back into the backing field on the first read, so every
            ' later read and the setter's equality check see the expanded filter text.
            If ObjectFilter_lp = "." Then
                ObjectFilter_lp = "ObjectType='UGMASTER'"
            End If
            Return ObjectFilter_lp
        End Get
        Set(Value As String)
            If Not String.Equals(ObjectFilter_lp, Value) Then
                ObjectFilter_lp = Value
            End If
        End Set
    End Property
    Private ObjectFilter_lp As String


    <PropertyOrderAttribute(11)>
    <DescriptionAttribute("Defines an (SQL-WHERE) filter for autoselcting objects for the current ProcessGroup" & vbNewLine & _
                          "Enter '.'  to use the filter:[ObjectType='UGMASTER'] // Enter '..' to use autoselect all objects as selectet by the ObjectFilter:[=ObjectFilter]")> _
    Public Property AutoSelectObjects As String
        Get
            ' Both shorthands are expanded into the field on read; '..' becomes the literal text
            ' "=ObjectFilter", which is returned as is and not resolved here.
            If AutoSelectObjects_lp = "." Then
                AutoSelectObjects_lp = "ObjectType='UGMASTER'"
            End If
            If AutoSelectObjects_lp = ".." Then
                AutoSelectObjects_lp = "=ObjectFilter"
            End If
            Return AutoSelectObjects_lp
        End Get
        Set(Value As String)
            If Not String.Equals(AutoSelectObjects_lp, Value) Then
                AutoSelectObjects_lp = Value
            End If
        End Set
    End Property
    Private AutoSelectObjects_lp As String

    <PropertyOrderAttribute(12)>
    <DescriptionAttribute("Defines if his ProcessGroup will set automaticly now DateTime Option in JobPlaner-Task" & vbNewLine & _
                          "Default=false")> _
    Public Property StartDateTimeSetNow As Boolean = False

End Class

Public Class JobPlanerSettingsConverter
    Inherits PropertySorter

    ''' <summary>
    ''' Adds StatusConfig as an allowed conversion target on top of whatever the base converter
    ''' reports.
    ''' </summary>
    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(StatusConfig) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        ' Reading the properties here goes through their getters, so showing the summary also
        ' expands any '.' or '..' shorthand in the stored values. Example output:
        ' "Obj.Filter:[ObjectType='UGMASTER'] - AutoSel:Obj.:[=ObjectFilter] - AutoStart
        ' Now:[False] - ".
        If destinationType Is GetType(String) AndAlso TypeOf value Is JobPlanerSettings Then
            Dim _JobPlanerSettings = DirectCast(value, JobPlanerSettings)
            Dim sb As New System.Text.StringBuilder
            sb.Append("Obj.Filter:[" + _JobPlanerSettings.ObjectFilter + "] - ")
            sb.Append("AutoSel:Obj.:[" + _JobPlanerSettings.AutoSelectObjects + "] - ")
            sb.Append("AutoStart Now:[" + _JobPlanerSettings.StartDateTimeSetNow.ToString + "] - ")
            Return sb.ToString
        End If
        ' Any other value or target type is handed to the base converter.
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class

''' <summary>
''' The process group's status configuration; JobPlanerSettingsConverter names it as a target type.
''' </summary>
Public Class StatusConfig
End Class
End Namespace
