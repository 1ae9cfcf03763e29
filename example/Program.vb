''' <summary>
''' A caller's use: derive a column from a process record's result message, colour it, save the
''' column definitions as XML and print the record's summary.
''' </summary>
Module Program
    Sub Main()
        Dim data As New ObjectProcessData_cls With {.ProcessState = "Done", .ProcessResultCode = "0", .ProcessResultMsg = "Checked [Rf:12.5] OK"}

        Dim column As New ColumnDefinition
        Dim format As New ColumnDefinitionCellFormat
        column.CellFormats.Add(format)
        Dim cell = Regex.Replace(data.ProcessResultMsg, column.ResultingRegExPattern, column.ResultingReplacement)
        Console.WriteLine("{0}: {1}", column, cell)
        Console.WriteLine("{0} applies to the message: {1}", format, Regex.IsMatch(data.ProcessResultMsg, format.ResultingRegExPattern))

        Dim writer As New StringWriter
        Dim serializer As New XmlSerializer(GetType(ColumnDefinitions))
        serializer.Serialize(writer, New ColumnDefinitions From {column})
        Console.WriteLine(writer)

        Console.WriteLine(data)
    End Sub
End Module
