''' <summary>
''' Checks three behaviours of a process record: ResetToDefaultValues, the ToString summary and an
''' XmlSerializer round trip. Each test fills a record through an object initializer and then
''' asserts which values change, which stay and which are left out. The reset test relies on the
''' same Result_Obj instance surviving the reset. The round trip compares summaries before and
''' after, so changing the fields ToString writes or the set that is serialised affects more than
''' one test.
''' </summary>
Public Class ObjectProcessDataTests

    ''' <summary>
    ''' Every field back to its default, the same Result_Obj kept and its ResultBol forced False.
    ''' </summary>
    <Fact>
    Public Sub ResetRestoresDefaultsAndKeepsResultObject()
        ' Every field gets a non-default value, so any field the reset skips fails one of the
        ' checks below.
        Dim data As New ObjectProcessData_cls With {
            .ProcessState = "Done", .ProcessStateExtendetEdit_SQL = "x=1", .ProcessCMDLine = "run",
            .ProcessResultCode = "7", .ProcessResultCodeBinary = 7, .ProcessResultMsg = "m",
            .ProcessResultHasWarning = True, .ProcessResultLink = "l", .ProcessOnComputer = "pc",
            .ProcessPrgUsedVer = "1", .ProcessObjectSaveVersion = "2",
            .ProcessTimeStart = Now, .ProcessTimeEnd = Now}
        ' The record's result already reads False, although a JF_Return_cls on its own resets to
        ' True. Setting it True here lets the check after the reset show that the record forces it
        ' back to False.
        Dim result = data.Result_Obj
        Assert.False(result.ResultBol)
        result.ResultBol = True

        data.ResetToDefaultValues()

        ' Assert.Same checks reference identity, so the reset must reuse the existing result
        ' object rather than replace it.
        Assert.Same(result, data.Result_Obj)
        Assert.False(data.Result_Obj.ResultBol)
        For Each value In {data.ProcessState, data.ProcessStateExtendetEdit_SQL, data.ProcessCMDLine, data.ProcessResultCode,
                          data.ProcessResultMsg, data.ProcessResultLink, data.ProcessOnComputer, data.ProcessPrgUsedVer, data.ProcessObjectSaveVersion}
            Assert.Equal("", value)
        Next
        Assert.Equal(0L, data.ProcessResultCodeBinary)
        Assert.False(data.ProcessResultHasWarning)
        Assert.Equal(New DateTime(1900, 1, 1), data.ProcessTimeStart)
        Assert.Equal(New DateTime(1900, 1, 1), data.ProcessTimeEnd)
    End Sub

    ''' <summary>
    ''' State, result and versions only.
    ''' </summary>
    <Fact>
    Public Sub ToStringListsStateResultAndVersions()
        ' Command line, computer and binary code are set but absent from the expected string,
        ' which shows that ToString leaves them out.
        Dim data As New ObjectProcessData_cls With {
            .ProcessState = "Done", .ProcessResultCode = "0", .ProcessResultHasWarning = True, .ProcessResultMsg = "[Rf:1]",
            .ProcessResultLink = "lnk", .ProcessPrgUsedVer = "12", .ProcessObjectSaveVersion = "11",
            .ProcessCMDLine = "cmd", .ProcessOnComputer = "pc", .ProcessResultCodeBinary = 5}
        ' Each label and value is wrapped as [label:value] in a fixed order. The message's own
        ' brackets are not escaped, so "[Rf:1]" nests inside the P.Msg part.
        Assert.Equal("[P.Stat:Done][P.ResCode:0][P.WRN:True][P.Msg:[Rf:1]][P.Lnk:lnk][P.PrgUSEDv:12][P.Object.SAVEv:11]", data.ToString())
    End Sub

    ''' <summary>
    ''' The serialised values come back; the result object and the logger are not written.
    ''' </summary>
    <Fact>
    Public Sub XmlRoundTripKeepsSerialisedValues()
        Dim data As New ObjectProcessData_cls With {
            .ProcessState = "Done", .ProcessResultCodeBinary = 42, .ProcessResultHasWarning = True,
            .ProcessTimeStart = New DateTime(2026, 3, 4, 5, 6, 7), .ProcessObjectSaveVersion = "11"}
        Dim serializer As New XmlSerializer(GetType(ObjectProcessData_cls))
        Dim writer As New StringWriter
        serializer.Serialize(writer, data)
        Dim xml = writer.ToString()

        Assert.DoesNotContain("Result_Obj", xml)
        Assert.DoesNotContain("NLog", xml)
        Dim back = DirectCast(serializer.Deserialize(New StringReader(xml)), ObjectProcessData_cls)
        ' Comparing summaries covers the state, result and version fields in one check. The next
        ' lines cover the binary code and start time, which ToString omits.
        Assert.Equal(data.ToString(), back.ToString())
        Assert.Equal(42L, back.ProcessResultCodeBinary)
        Assert.Equal(data.ProcessTimeStart, back.ProcessTimeStart)
        ' The end time was never set, so it comes back as the reset default rather than
        ' DateTime.MinValue.
        Assert.Equal(New DateTime(1900, 1, 1), back.ProcessTimeEnd)
    End Sub

End Class
