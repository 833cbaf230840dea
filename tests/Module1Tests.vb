''' <summary>
''' Checks ValidateFld and ValidateData with literal inputs, then reads the module-level fields they
''' set, such as strExlValue, strErrMessage, strSTDCode, strEnum and strWrongPattern. Those fields
''' outlive each call, so a test assigns what a check reads (MinVal, MaxVal, strFieldName,
''' dsDataType) just before calling it.
''' </summary>
Public Class Module1Tests

    <Fact>
    Public Sub ValidateFldTakesTheDefaultForAnEmptyCellAndElseChecksTheType()
        ' An empty mandatory value fails unless the last argument gives a default; with "7" it
        ' passes and strExlValue becomes "7".
        Dim strValue As String = ""
        Assert.False(ValidateFld(strValue, "LONG", "Yes", "", "", "", ""))
        Assert.True(ValidateFld(strValue, "LONG", "Yes", "", "", "", "7"))
        Assert.Equal("7", strExlValue)
        Assert.True(ValidateFld(strValue, "LONG", "No", "", "", "", ""))
        strValue = "12.5"
        Assert.False(ValidateFld(strValue, "LONG", "No", "", "", "", ""))
        strValue = "12345"
        ' With a limit of "4", five characters fail; "123" then passes although strExlValue holds
        ' five characters, so the limit is judged on the value passed in.
        Assert.False(ValidateFld(strValue, "STRING", "No", "", "4", "", ""))
        strValue = "123"
        strExlValue = "12345"
        Assert.True(ValidateFld(strValue, "STRING", "No", "", "4", "", ""))
    End Sub

    <Fact>
    Public Sub ValidateDataRewritesADateWithinItsBounds()
        ' MinVal and MaxVal are shared bounds, so they are cleared before the date checks.
        MinVal = ""
        MaxVal = ""
        Dim strDate As String = "March 5, 2008"
        Assert.True(ValidateData(strDate, "DATE"))
        Assert.Equal("2008-03-05", strDate)
        MinVal = "April 1, 2008"
        strDate = "March 5, 2008"
        Assert.False(ValidateData(strDate, "DATE"))
        MinVal = ""
        strDate = "not a date"
        Assert.False(ValidateData(strDate, "DATE"))
    End Sub

    <Fact>
    Public Sub ValidateDataChecksWholeNumbersAndSplitsThePhoneNumber()
        Assert.False(ValidateData("12.5", "LONG"))
        Assert.False(ValidateData("-99999999999999", "LONG"))
        Assert.True(ValidateData("-12", "LONG"))
        ' An ordinary field name is set before the negative UNSIGNEDLONG check, because PhoneNo
        ' and STDCode are handled differently below.
        strFieldName = "Amount"
        Assert.False(ValidateData("-12", "UNSIGNEDLONG"))
        Assert.False(ValidateData("123456", "STRING", "5"))

        strFieldName = "PhoneNo"
        Dim strPhone As String = "022-2345678"
        ' For PhoneNo, the value keeps only the part after the hyphen, and a number with no hyphen
        ' fails with the format message.
        Assert.True(ValidateData(strPhone, "UNSIGNEDLONG"))
        Assert.Equal("2345678", strPhone)
        Assert.False(ValidateData("2345678", "UNSIGNEDLONG"))
        Assert.Equal("Invalid Format: STDCode-Phone No", strErrMessage)
        strFieldName = "STDCode"
        strPhone = "022-2345678"
        Assert.True(ValidateData(strPhone, "UNSIGNEDLONG"))
        Assert.Equal("022", strSTDCode)

        Dim strTrade As String = "ABCDEFGXYZ"
        ' TRADE keeps the last three characters.
        Assert.True(ValidateData(strTrade, "TRADE"))
        Assert.Equal("XYZ", strTrade)
    End Sub

    <Fact>
    Public Sub ValidateDataLooksUpEnumsThenPatterns()
        dsDataType = New DataSet
        Dim tblEnum As DataTable = dsDataType.Tables.Add("ENum")
        tblEnum.Columns.Add("ENumName")
        tblEnum.Columns.Add("ValueInExcel")
        tblEnum.Columns.Add("Value")
        tblEnum.Rows.Add("Status", "Individual", "I")
        Dim tblPattern As DataTable = dsDataType.Tables.Add("Pattern")
        tblPattern.Columns.Add("PatternName")
        tblPattern.Columns.Add("Pattern")
        tblPattern.Rows.Add("Code", "^[A-Z]{?}$")

        Dim strValue As String = "Individual"
        Assert.True(ValidateData(strValue, "Status"))
        Assert.Equal("I", strValue)
        Assert.False(ValidateData("Firm", "Status"))
        Assert.Equal("Status", strEnum)
        Assert.True(ValidateData("ABCDE", "Code"))
        ' The ? takes the value's length, so "ABC1E" gives ^[A-Z]{5}$, which the digit 1 breaks.
        Assert.False(ValidateData("ABC1E", "Code"))
        Assert.Equal("Pattern: ^[A-Z]{5}$", strWrongPattern)
    End Sub
End Class
