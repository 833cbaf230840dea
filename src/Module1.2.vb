' Validates spreadsheet cell values against typed rules, rewrites a generated XML file for
' printing, and tracks and ends the Excel processes the program starts. Module-level fields are
' shared state: ValidateFld and ValidateData report through strExlValue, strEnum, strWrongPattern,
' strErrMessage, strPhoneNo and strSTDCode, and read MinVal, MaxVal, strFieldName and the ENum and
' Pattern tables in dsDataType. StoreExcelProcess is called before Excel starts and
' GetExcelProcess afterward, so that the new process id ends up in strProcessID for KillProcess.
' KillExcelObject uses ReleaseComObject to free COM references level by level before closing the
' workbook and quitting Excel.
Imports System.Xml
Imports System.Runtime.InteropServices
Imports system.Data
Imports System.Data.OleDb
Imports system.Net
Imports System.IO
Module Module1
   Public strMstExlFile, dbName, strExlFile, strSchemaFile As String
   Public strXMLFilePath As String
   Public conITR As OleDb.OleDbConnection
   Public DemoVersion As Boolean
   Public strError As String
   ''' <summary>
   ''' ValidateData filters this DataSet's "ENum" table (ENumName, ValueInExcel, Value) and its
   ''' "Pattern" table (PatternName, Pattern), so both must be loaded before any non-built-in type
   ''' is validated.
   ''' </summary>
   Public dsDataType As New DataSet
   Public strSheetName As String
   Public dtCreationDate As Date
   Public strIntermediaryCity, strTempXML As String
   Public strDatabaseName As String
   Public strDBPwd As String
   Public strFieldName As String
   Public objExcel As Object
   ''' <summary>
   ''' Filled by GetExcelProcess from an integer process id. KillProcess converts it with CDbl, so
   ''' it must hold a number whenever KillProcess runs without an argument.
   ''' </summary>
   Public strProcessID As String
   Public reqWebSite As WebRequest = WebRequest.Create("http://www.vendor.example/ITR0910.htm")
   Public strPhoneNo As String
   Public strSTDCode As String
   Public strVersion As String = "Version : " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build.ToString
   Public strAstYr, strFinYr, strFormNo, strPan, strCoName, strExlValue As String
   Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long
   Public strWSheetPwd As String = "WORKSHEET_PASSWORD"
   Public Declare Function DogRead Lib "Win32dll" (ByVal DogBytes As Integer, ByVal DogAddr As Integer, ByVal DogData As String) As Integer
   Public strXMLFileName, mSchemaFile As String
   Public strXsdFileName As String
   Public strErrMessage As String
   ''' <summary>
   ''' VB array bounds are inclusive, so each of these two arrays has 61 slots, indexes 0 to 60.
   ''' </summary>
   Public strErrorSheet(60) As String
   Public strErrorNo(60) As Short
   Public blnView As Boolean
   Public strDongleStatus As String
   Public strEnum, strWrongPattern As String
   ''' <summary>
   ''' ValidateData's DATE case uses these as its allowed range. A bound only takes effect when it
   ''' passes IsDate, so an empty or non-date value switches that side of the check off.
   ''' </summary>
   Public MinVal, MaxVal As String
   ''' <summary>
   ''' Holds the ids of Excel processes that were already running before the program started its own
   ''' instance. StoreExcelProcess fills it and GetExcelProcess reads it.
   ''' </summary>
   Public aryExcel As New ArrayList
   Declare Function GetSystemDefaultLCID Lib "kernel32" () As Integer
   Declare Function SetLocaleInfo Lib "kernel32" Alias _
       "SetLocaleInfoA" (ByVal Locale As Integer, ByVal LCType As Integer, _
       ByVal lpLCData As String) As Boolean
   Public mApplnVer As String
   ''' <summary>
   ''' Decides whether one field value is acceptable. For an empty value, a non-empty default Dvalue
   ''' makes it pass and is put in strExlValue, not in strFldVal. An empty mandatory field with no
   ''' default fails, and an empty optional field passes. Non-empty values go through ValidateData,
   ''' which may rewrite strFldVal through ByRef, and are then checked for length against MaxVal.
   ''' </summary>
   Public Function ValidateFld(ByRef strFldVal As String, ByVal strDataType As String, ByVal StrMandatory As String, ByVal MinVal As String, ByVal MaxVal As String, ByVal LenVal As String, ByVal Dvalue As String) As Boolean
       If StrMandatory = "Yes" Then
           If Dvalue = "" And strFldVal = "" Then
               Return False
           ElseIf Dvalue <> "" And strFldVal = "" Then
               strExlValue = Dvalue
               Return True
           End If
       Else
           If Dvalue <> "" And strFldVal = "" Then
               strExlValue = Dvalue
               Return True
           ElseIf strFldVal = "" Then
               Return True
           End If
       End If
       ' The MinVal and MaxVal parameters of this function shadow the module fields, but
       ' ValidateData's DATE check reads the module fields. Callers must therefore set those
       ' fields first.
       If Not ValidateData(strFldVal, strDataType, LenVal) Then Return False
       If MaxVal <> "" Then
           ' The length is measured after ValidateData has rewritten the value. For example, a
           ' date normalized to "2009-04-01" has 10 characters, so a MaxVal of "8" rejects it.
           If strFldVal.Length > Val(MaxVal) Then
               Return False
           End If
       End If
       Return True
   End Function
   ''' <summary>
   ''' Checks StrbaseVal against a built-in type name or a name defined in dsDataType, and may
   ''' replace it with the form used in the output. strEnum and strWrongPattern are cleared first,
   ''' so afterward they describe only why this call failed. Cases without their own Return fall
   ''' through to the final Return True.
   ''' </summary>
   Public Function ValidateData(ByRef StrbaseVal As String, ByVal strDatatype As String, Optional ByVal MaxLen As String = "") As Boolean
       Dim valDate As Date
       Dim strValue As String
       strEnum = ""
       strWrongPattern = ""
       Select Case UCase(strDatatype)
           Case "DATE"
               strValue = StrbaseVal
               If IsDate(strValue) = False Then Return False
               Dim strDefDate As String
               strDefDate = StrbaseVal
               If IsDate(MinVal) Then
                   If CDate(MinVal) > CDate(strDefDate) Then
                       Return False
                   End If
               End If
               If IsDate(MaxVal) Then
                   If CDate(MaxVal) < CDate(strDefDate) Then
                       Return False
                   End If
               End If
               valDate = CDate(strValue)
               ' Normalizes the date to yyyy-MM-dd. For example, a value that parses as 5 March
               ' 2009 becomes "2009-03-05". IsDate and CDate parse according to the current
               ' culture.
               StrbaseVal = valDate.Year & "-" & Format(valDate.Month, "00") & "-" & Format(valDate.Day, "00")
               Return True
           Case "STRING"
               If MaxLen <> "" Then
                   If StrbaseVal.Length > Val(MaxLen) Then
                       Return False
                   End If
               End If
               Return True
           ' DECIMAL and DOUBLE, like STRING, only compare the character count with MaxLen, so
           ' non-numeric text passes here.
           Case "DECIMAL"
               If MaxLen <> "" Then
                   If StrbaseVal.Length > Val(MaxLen) Then
                       Return False
                   End If
               End If
               Return True
           Case "DOUBLE"
               If MaxLen <> "" Then
                   If StrbaseVal.Length > Val(MaxLen) Then
                       Return False
                   End If
               End If
               Return True
           Case "LONG"
               strValue = StrbaseVal
               If Not IsNumeric(strValue) Then Return False
               ' Accepts whole numbers from -9999999999999 up to 99999999999999.
               If Int(strValue) < -9999999999999 Or Int(strValue) > 99999999999999 Then Return False
               ' Rejects fractions. For "12.5", Int gives 12 while Val gives 12.5, so the values
               ' differ and the call returns False.
               If Int(strValue) <> Val(strValue) Then Return False
               Return True
           Case "UNSIGNEDLONG"
               ' PHONENO and STDCODE cells hold "STD-phone" text such as "022-12345678". PHONENO
               ' keeps the part after the first hyphen ("12345678") and STDCODE keeps the part
               ' before it ("022"), and each copy is also stored in strPhoneNo or strSTDCode. A
               ' PHONENO without a hyphen fails with a format message. An STDCODE without one
               ' becomes empty and then fails the IsNumeric test below.
               If strFieldName.ToUpper = "PHONENO" Then
                   If StrbaseVal.Contains("-") Then
                       Dim arrStr As String() = StrbaseVal.Split("-")
                       StrbaseVal = arrStr(1)
                       strPhoneNo = StrbaseVal
                   Else
                       strErrMessage = "Invalid Format: STDCode-Phone No"
                       Return False
                   End If
               ElseIf strFieldName.ToUpper = "STDCODE" Then
                   If StrbaseVal.Contains("-") Then
                       Dim arrStr As String() = StrbaseVal.Split("-")
                       StrbaseVal = arrStr(0)
                       strSTDCode = StrbaseVal
                   Else
                       StrbaseVal = ""
                   End If
               End If
               strValue = StrbaseVal
               If Not IsNumeric(strValue) Then Return False
               ' Same test as LONG but with zero as the lower bound. A value that passes falls
               ' through to the Return True at the end.
               If Int(strValue) < 0 Or Int(strValue) > 99999999999999 Then Return False
               If Int(strValue) <> Val(strValue) Then Return False
           Case "TRADE"
               ' Drops the first seven characters when the value is longer than seven, so
               ' "ABCDEFG123" becomes "123". Shorter values are kept as they are, and the case
               ' always passes.
               If StrbaseVal.Length > 7 Then
                   StrbaseVal = StrbaseVal.Substring(7)
               End If
           Case Else
               ' Any other type name is looked up first as an enumeration and then as a pattern.
               ' Quotes are doubled so that names or values containing apostrophes don't break the
               ' Select filter text.
               Dim rowsEnum As DataRow() = dsDataType.Tables("ENum").Select("ENumName ='" & Replace(strDatatype, "'", "''") & "'")
               If rowsEnum.Length > 0 Then
                   'Check for the value in the excel with preffered
                   rowsEnum = dsDataType.Tables("ENum").Select("ENumName ='" & Replace(strDatatype, "'", "''") & "' and ValueInExcel='" & Replace(StrbaseVal, "'", "''") & "'")
                   If rowsEnum.Length > 0 Then
                       ' Replaces the spreadsheet wording with the stored code from the Value
                       ' column. When no row matches, strEnum names the enumeration so the caller
                       ' can build its error text.
                       StrbaseVal = rowsEnum(0)("Value")
                       Return True
                   Else
                       strEnum = strDatatype
                       Return False
                   End If
               Else
                   Dim rowsUDT As DataRow() = dsDataType.Tables("Pattern").Select("PatternName ='" & Replace(strDatatype, "'", "''") & "'")
                   If rowsUDT.Length > 0 Then
                       ' Every "?" in the stored pattern is replaced with the value's length, so
                       ' "[0-9]{?}" checked against "12345" becomes "[0-9]{5}". Regex.Match
                       ' succeeds on a match anywhere in the value unless the pattern itself has
                       ' anchors.
                       Dim strRegex As String = Replace(CStr(rowsUDT(0)("Pattern")), "?", CStr(StrbaseVal.Length))
                       Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(StrbaseVal, strRegex)
                       Dim blnSucess As Boolean = m.Success
                       If Not blnSucess Then
                           strWrongPattern = "Pattern: " & strRegex
                       End If
                       Return blnSucess
                       'UDT present in xsd
                   Else
                       ' An unknown type is reported and rejected.
                       MsgBox("Error . Data type not present")
                       Return False
                   End If

               End If
       End Select
       Return True
   End Function
   ''' <summary>
   ''' Calls Marshal.ReleaseComObject until the runtime's reference count reaches zero, then forces
   ''' a garbage collection. The Finally block clears the caller's variable through ByRef even when
   ''' an error was shown.
   ''' </summary>
   Public Sub ReleaseComObject(ByRef Reference As Object)
       Try
           Do While (Marshal.ReleaseComObject(Reference) > 0)
           Loop
       Catch ex As Exception
           MsgBox(ex.Message)
       Finally
           Call GC.Collect()
           Reference = Nothing
       End Try
   End Sub
   ''' <summary>
   ''' Walks the worksheets and the rows of each used range, keeping each COM object in its own
   ''' variable so it can be released explicitly. For each row it reads the column 6 hyperlink and
   ''' the column 2 text into locals. It then closes the workbook without saving and quits Excel.
   ''' Any intermediate object left unreleased can keep the Excel process alive after Quit.
   ''' </summary>
   Sub KillExcelObject(ByVal objDelExcel As Object, ByVal objDelWorkBook As Object)
       Dim IntSheetCounter As Long
       Dim IntRowCounter As Long
       Dim lngRowCount As Long
       Dim objWorksheets As Object
       Dim objWorksheet() As Object
       Dim strWorksheetName As String

       Dim objRow() As Object
       Dim objrows As Object
       Dim intSheetCount As Integer
       Dim intColumnCount As Integer

       Dim objUsedRange As Object

       Dim objcolumns As Object
       Dim objrange As Object
       Dim objHyperlinks As Object
       Dim cellHyperLink As String
       Dim StrCellRange As String

       Try

           objWorksheets = objDelWorkBook.Worksheets
           intSheetCount = objWorksheets.count
           ReDim objWorksheet(intSheetCount)

           For IntSheetCounter = 1 To intSheetCount - 1

               objWorksheet(IntSheetCounter) = objWorksheets(IntSheetCounter)
               objUsedRange = objWorksheets(IntSheetCounter).UsedRange
               strWorksheetName = objWorksheet(IntSheetCounter).name


               objcolumns = objUsedRange.Columns
               intColumnCount = objcolumns.Count
               objrows = objUsedRange.Rows
               lngRowCount = objrows.Count
               ReDim objRow(lngRowCount)

               For IntRowCounter = 1 To lngRowCount
                   objRow(IntRowCounter) = objrows(IntRowCounter)
                   objrange = objRow(IntRowCounter).Cells(6)
                   objHyperlinks = objrange.Hyperlinks
                   If objHyperlinks.Count > 0 Then
                       Dim hyp As Object = objrange.Hyperlinks(1)
                       cellHyperLink = hyp.Address
                       Dim cel As Object = objRow(IntRowCounter).Cells
                       Dim ce As Object = cel(2)
                       StrCellRange = ce.Text
                       ReleaseComObject(ce)
                       ReleaseComObject(cel)
                       ReleaseComObject(hyp)
                   End If
                   ReleaseComObject(objHyperlinks)
                   ReleaseComObject(objrange)
                   ReleaseComObject(objRow(IntRowCounter))
               Next
               objRow = Nothing
               ReleaseComObject(objcolumns)
               ReleaseComObject(objrows)
               ReleaseComObject(objUsedRange)
               ReleaseComObject(objWorksheet(IntSheetCounter))
           Next

           objWorksheet = Nothing

           ReleaseComObject(objWorksheets)

           ' Close(False) discards unsaved changes. The workbook reference is released before Quit
           ' so that nothing outside Excel still holds it.
           objDelWorkBook.Close(False)
           ReleaseComObject(objDelWorkBook)

           objDelExcel.Quit
           ReleaseComObject(objDelExcel)

       Catch ex As Exception
           MsgBox(ex.Message)
           MsgBox(ex.Source)
       End Try
   End Sub
   ''' <summary>
   ''' Copies strBaseFile line by line to C:\Temp\PrintXml.xml, overwriting that file, and returns
   ''' the path. Each opening DeductSec48 tag starts a new number, so the first element becomes
   ''' DeductSec481 and the second DeductSec482. DedUs10Detail gets the deduction type taken from a
   ''' preceding Deduct line. Lines mentioning DedFromUndertaking are wrapped in a DedFromUnder
   ''' element.
   ''' </summary>
   Function strNewXmlFile(ByVal strBaseFile As String) As String
       If Not Directory.Exists("C:\Temp") Then
           Directory.CreateDirectory("C:\Temp")
       End If
       Dim SchedBFLA As Boolean = False
       Dim i As Integer
       Dim i2 As Short
       Dim tempStr, DedType As String
       Dim strPrevRowData As String
       Dim strEleName As String
       Using swPrintTaxes As New IO.StreamWriter("C:\Temp\PrintXml.xml"), srBaseFile As New StreamReader(strBaseFile)
           i = 0
           strEleName = "DeductSec48"
           Do
               ' The loop test comes after the body, so the pass on which ReadLine returns Nothing
               ' still runs and writes a final empty line.
               tempStr = srBaseFile.ReadLine
               If InStr(tempStr, "ITRForm:ScheduleBFLA", CompareMethod.Binary) > 0 Then SchedBFLA = True
               ' strPrevRowData still holds the previous line here, so the deduction type comes from the
               ' line before the one being written.
               i2 = InStr(strPrevRowData, "<ITRForm:Deduct", CompareMethod.Binary)
               If i2 > 0 Then
                   ' DedType keeps its value until the next Deduct line is seen, so it is applied
                   ' to every later DedUs10Detail. Before the first Deduct line it is Nothing, and
                   ' the name stays unchanged.
                   DedType = Replace(Trim(strPrevRowData).Substring(i2 + 2), ">", "")
               End If
               If SchedBFLA Then
                   If InStr(tempStr, "HP>", CompareMethod.Binary) > 0 Or InStr(tempStr, "BusProfInclSpecProf>", CompareMethod.Binary) > 0 Or InStr(tempStr, "STCG>", CompareMethod.Binary) > 0 Or InStr(tempStr, "STCG>", CompareMethod.Binary) > 0 Or InStr(tempStr, "LTCG>", CompareMethod.Binary) > 0 Or InStr(tempStr, "OthSrcInclRaceHorse>", CompareMethod.Binary) > 0 Then
                       ' Once ScheduleBFLA has been seen, the flag stays set for the rest of the
                       ' file. In matching lines every ">" gets a "1" in front of it, so
                       ' "<ITRForm:HP>500</ITRForm:HP>" becomes "<ITRForm:HP1>500</ITRForm:HP1>".
                       tempStr = Replace(tempStr, ">", "1>")
                   End If

               End If
               strPrevRowData = tempStr
               ' The counter advances on each opening tag before the rename. The opening tag and
               ' its matching closing tag therefore get the same number.
               If InStr(tempStr, "<ITRForm:DeductSec48>", CompareMethod.Binary) > 0 Then
                   i = i + 1
                   strEleName = "DeductSec48" & i
               End If
               tempStr = Replace(tempStr, "DeductSec48", strEleName)
               tempStr = Replace(tempStr, "DedUs10Detail", "DedUs10Detail" & DedType)
               If InStr(tempStr, "DedFromUndertaking") > 0 Then
                   swPrintTaxes.WriteLine(Space(10) & "<ITRForm:DedFromUnder>")
                   swPrintTaxes.WriteLine(Space(1) & tempStr)
                   swPrintTaxes.WriteLine(Space(10) & "</ITRForm:DedFromUnder>")
               Else
                   swPrintTaxes.WriteLine(tempStr)
               End If
           Loop While tempStr IsNot Nothing
           swPrintTaxes.Flush()
           swPrintTaxes.Close()
           srBaseFile.Close()
       End Using
       Return "C:\Temp\PrintXml.xml"
   End Function
   ''' <summary>
   ''' Writes "dd/MM/yyyy" into the locale setting selected by 31 for the system default locale. It
   ''' then ends the program with End, so the wizard has to be started again.
   ''' </summary>
   Public Sub ChangeDate()
       Dim intLCID As Integer
       Try
           intLCID = GetSystemDefaultLCID()
           SetLocaleInfo(intLCID, 31, "dd/MM/yyyy")
           MsgBox("Date Format Changed Successfully. Please run eTdsWizard again", vbInformation)
           End
       Catch ex As Exception
           MsgBox(ex.Message)
       End Try
   End Sub
   ''' <summary>
   ''' Records the ids of Excel processes already running. Errors are ignored, which can leave the
   ''' list partly filled.
   ''' </summary>
   Public Sub StoreExcelProcess()
       Dim Excelproc() As Process
       Dim print As Boolean = False

       aryExcel.Clear()
       Try
           Excelproc = Process.GetProcessesByName("Excel")

           For Each excel In Excelproc
               aryExcel.Add(excel.Id)
           Next
       Catch ex As Exception

       End Try
   End Sub
   ''' <summary>
   ''' Stores the id of the first Excel process that is not in aryExcel. If every running instance
   ''' is already listed, strProcessID keeps its previous value.
   ''' </summary>
   Public Sub GetExcelProcess()
       Dim Excelproc() As Process
       Dim print As Boolean = False
       Try
           Excelproc = Process.GetProcessesByName("Excel")
           For Each excel In Excelproc
               If aryExcel.Contains(excel.Id) = False Then
                   strProcessID = excel.Id
                   Exit Sub
               End If
           Next
       Catch ex As Exception

       End Try
   End Sub
   ''' <summary>
   ''' Kills the Excel process whose id equals mID, or strProcessID when mID is empty, and stops
   ''' after the first match. A non-numeric id makes CDbl throw, and the error is swallowed without
   ''' killing anything.
   ''' </summary>
   Public Sub KillProcess(Optional ByVal mID As String = "")
       Dim Excelproc() As Process
       Dim print As Boolean = False
       Dim strID As String
       Try
           If mID = "" Then
               strID = strProcessID
           Else
               strID = mID
           End If
           Excelproc = Process.GetProcessesByName("Excel")
           For Each excel In Excelproc
               If CDbl(strID) = excel.Id Then
                   excel.Kill()
                   Exit Sub
               End If
           Next
       Catch ex As Exception

       End Try
   End Sub
End Module
