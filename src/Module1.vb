Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports System.Net
Imports System.Reflection

''' <summary>
''' Module-level fields act as shared state between the validation, spreadsheet-cleanup and
''' process-tracking routines, so a value set by one routine is read by another without being
''' passed.
''' </summary>
Module Module1

    Public strMstExlFile As String
    Public dbName As String, strExlFile As String, strSchemaFile As String
    Public strXMLFilePath As String
    Public conITR As System.Data.OleDb.OleDbConnection

    Public DemoVersion As Boolean
    Public strError As String
    Public dsDataType As New DataSet
    Public strSheetName As String

    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long

    Public dtCreationDate As Date, strIntermediaryCity As String
    Public strTempXML As String
    Public strDatabaseName, strDBPwd As String

    Public strFieldName As String
    Public objExcel As Object

    ''' <summary>
    ''' Holds the ID of the spreadsheet process found by GetExcelProcess, and it is the ID that
    ''' KillProcess ends when it gets no argument.
    ''' </summary>
    Public strProcessID As String
    ''' <summary>
    ''' Only builds the request object when the module is first used. No network traffic happens
    ''' until a response is asked for.
    ''' </summary>
    Public reqWebSite As WebRequest = WebRequest.Create("http://www.taxupdates.example/ITR0708.htm")

    Public strPhoneNo, strSTDCode As String
    Public strVersion As String = "Version : " & Assembly.GetExecutingAssembly.GetName.Version.Major.ToString & "." & Assembly.GetExecutingAssembly.GetName.Version.Minor.ToString & "." & Assembly.GetExecutingAssembly.GetName.Version.Build.ToString

    Public strAstYr, strFinYr As String
    Public strFormNo As String
    ''' <summary>
    ''' strExlValue is set by ValidateFld when a default replaces an empty cell.
    ''' </summary>
    Public strPan, strCoName, strExlValue As String
    Public strWSheetPwd As String = "WORKSHEET_PASSWORD"
    Public strXMLFileName, mSchemaFile, strXsdFileName, strErrMessage As String

    ''' <summary>
    ''' Both arrays have 61 slots, indexes 0 to 60.
    ''' </summary>
    Public strErrorSheet(60) As String
    Public strErrorNo(60) As Short
    Public blnView As Boolean
    Public strDongleStatus As String
    Public Declare Function DogRead Lib "Win32dll" (ByVal DogBytes As Integer, _
                                           ByVal DogAddr As Integer, _
                                           ByVal DogData As String) _
                                           As Integer

    ''' <summary>
    ''' strEnum and strWrongPattern are cleared on every ValidateData call and filled only when an
    ''' enum lookup or a pattern match fails. MinVal and MaxVal here are the date bounds that
    ''' ValidateData reads.
    ''' </summary>
    Public strEnum, strWrongPattern, MinVal, MaxVal As String

    ''' <summary>
    ''' Applies the mandatory/default rules first, then the type check, then the MaxVal length
    ''' check. strFldVal is ByRef, so ValidateData's normalised value (ISO date, enum value, split
    ''' phone part) flows back to the caller.
    ''' </summary>
    Public Function ValidateFld(ByRef strFldVal As String, ByVal strDataType As String, ByVal StrMandatory As String, ByVal MinVal As String, ByVal MaxVal As String, ByVal LenVal As String, ByVal Dvalue As String) As Boolean
        ' The match is exact, so "yes" or "YES" goes down the non-mandatory branch.
        If StrMandatory = "Yes" Then
            'If Enum OR Pattern compulsarily present In DB
            If Dvalue = "" And strFldVal = "" Then
                Return False
            ElseIf Dvalue <> "" And strFldVal = "" Then
                ' An empty mandatory cell with a default passes with the default stored in
                ' strExlValue, and the type check is skipped for it.
                strExlValue = Dvalue
                Return True
            End If
        Else
            If Dvalue <> "" And strFldVal = "" Then
                strExlValue = Dvalue
                Return True
            ElseIf strFldVal = "" Then
                ' An empty optional cell with no default passes without any type check.
                Return True
            End If
        End If

        ' The MinVal and MaxVal parameters are not passed on. ValidateData's DATE case reads the
        ' module-level fields of the same names.
        If Not ValidateData(strFldVal, strDataType, LenVal) Then Return False
        If MaxVal <> "" Then
            ' With MaxVal "10", an 11-character value fails.
            If strFldVal.Length > Val(MaxVal) Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns False on any mismatch and may rewrite StrbaseVal in place, so callers must use the
    ''' value after the call.
    ''' </summary>
    Public Function ValidateData(ByRef StrbaseVal As String, ByVal strDatatype As String, Optional ByVal MaxLen As String = "") As Boolean
        'Max Min & Length of Numeric Col should be Checked Afterwards
        strEnum = ""
        strWrongPattern = ""

        Select Case UCase(strDatatype)
            Case "DATE"
                Dim strSysDate As String = StrbaseVal
                ' IsDate and CDate parse by the current culture, so "31/12/2007" is a date only
                ' under a day-first short date setting.
                If Not IsDate(strSysDate) Then Return False

                Dim strDefDate As String = StrbaseVal
                ' Each bound is applied only when it parses as a date, so an empty MinVal or
                ' MaxVal means no limit on that side.
                If IsDate(MinVal) Then
                    If CDate(MinVal) > CDate(strDefDate) Then Return False
                End If
                If IsDate(MaxVal) Then
                    If CDate(MaxVal) < CDate(strDefDate) Then Return False
                End If
                Dim aDate As Date = strSysDate
                ' Rewrites the value as year-month-day with two-digit month and day, so 5 March
                ' 2008 becomes "2008-03-05".
                StrbaseVal = aDate.Year & "-" & Format(aDate.Month, "00") & "-" & Format(aDate.Day, "00")
                Return True

            Case "STRING"
                'For Col of MaxLen N/A
                If MaxLen <> "" Then
                    ' Checks only the character count, not the content. With MaxLen "14", a
                    ' 15-character value fails.
                    If StrbaseVal.Length > Val(MaxLen) Then Return False
                End If

                Return True

            Case "DECIMAL"
                'For Col of MaxLen N/A
                If MaxLen <> "" Then
                    If StrbaseVal.Length > Val(MaxLen) Then Return False
                End If

                Return True

            Case "DOUBLE" 'Same as Decimal
                'For Col of MaxLen N/A
                If MaxLen <> "" Then
                    If StrbaseVal.Length > Val(MaxLen) Then Return False
                End If

                Return True

            Case "LONG" ' Shows Integer Values in Wizard
                Dim strNum As String = StrbaseVal
                If Not IsNumeric(strNum) Then Return False
                ' Int truncates downward, and the allowed range is -9999999999999 to
                ' 99999999999999.
                If Int(strNum) < -9999999999999 Or Int(strNum) > 99999999999999 Then Return False
                ' Rejects fractions, because "12.5" gives Int 12 but Val 12.5.
                If Int(strNum) <> Val(strNum) Then Return False

                Return True

            Case "UNSIGNEDLONG" 'Allowed to Bo Empty in Excel
                'Separate STD Code & Phone No. In case of Contact Info
                If strFieldName.ToUpper = "PHONENO" Then
                    If StrbaseVal.Contains("-") Then
                        Dim y() As String = StrbaseVal.Split("-")
                        ' For "022-2345678" the phone part "2345678" replaces the value and is
                        ' kept in strPhoneNo.
                        StrbaseVal = y(1)
                        strPhoneNo = StrbaseVal
                    Else
                        strErrMessage = "Invalid Format: STDCode-Phone No"
                        Return False
                    End If
                ElseIf strFieldName.ToUpper = "STDCODE" Then
                    If StrbaseVal.Contains("-") = True Then
                        Dim z() As String = StrbaseVal.Split("-")
                        ' For "022-2345678" the code part "022" replaces the value and is kept in
                        ' strSTDCode. With no dash, the value becomes empty.
                        StrbaseVal = z(0)
                        strSTDCode = StrbaseVal
                    Else
                        StrbaseVal = ""
                    End If
                End If

                Dim strNum As String = StrbaseVal
                If Not IsNumeric(strNum) Then Return False
                ' Negative numbers are rejected. The upper limit matches the LONG case.
                If Int(strNum) < 0 Or Int(strNum) > 99999999999999 Then Return False
                If Int(strNum) <> Val(strNum) Then Return False

                Return True

            Case "TRADE"
                ' Drops the first seven characters when the value is longer than seven, so
                ' "ABCDEFGXYZ" becomes "XYZ". Shorter values stay as they are.
                If StrbaseVal.Length > 7 Then StrbaseVal = StrbaseVal.Substring(7)

            Case Else 'Master Data Type i.e. Enum or Pattern
                ' Any other type name is looked up first in the ENum table and then in the Pattern
                ' table of dsDataType, which must already be loaded.
                Dim drDView() As DataRow = dsDataType.Tables("ENum").Select("ENumName ='" & strDatatype & "'")

                'If Enum found
                If drDView.Length > 0 Then
                    'Check Enum exists or not
                    drDView = dsDataType.Tables("ENum").Select("ENumName ='" & strDatatype & "' and ValueInExcel='" & Replace(StrbaseVal, "'", "''") & "'")
                    If drDView.Length > 0 Then
                        ' The text shown in the cell is swapped for the stored Value of the
                        ' matching enum row.
                        StrbaseVal = drDView(0).Item("Value")
                        Return True
                    Else
                        strEnum = strDatatype
                        Return False
                    End If

                Else

                    'Check If Pattern Present
                    drDView = dsDataType.Tables("Pattern").Select("PatternName ='" & strDatatype & "'")
                    If drDView.Length > 0 Then
                        'Replace ? with Length of Val
                        Dim strPattern As String = Replace(drDView(0).Item("Pattern"), "?", StrbaseVal.Length())
                        ' Regex.Match succeeds on a match anywhere in the value unless the stored
                        ' pattern is anchored.
                        Dim match As Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(StrbaseVal, strPattern)
                        Dim blnPatternMatch As Boolean = match.Success
                        ' Keeps the expanded pattern so the caller can show the user what was
                        ' expected.
                        If Not blnPatternMatch Then strWrongPattern = "Pattern: " & strPattern
                        Return blnPatternMatch
                    Else
                        MsgBox("Error . Data type not present")
                        Return False
                    End If

                End If

        End Select

        ' TRADE reaches this line after its trim, so a trimmed trade value always passes.
        Return True
    End Function

    ''' <summary>
    ''' Calls Marshal.ReleaseComObject until the count reaches zero, so the runtime wrapper lets go
    ''' fully. The caller's variable is then cleared through ByRef.
    ''' </summary>
    Public Sub ReleaseComObject(ByRef Reference As Object)
        Try

            While Runtime.InteropServices.Marshal.ReleaseComObject(Reference) > 0

            End While

        Catch ex As Exception

            MsgBox(ex.Message)

        Finally

            ' Forces a collection so wrappers that are no longer reachable are finalised before
            ' the spreadsheet application is asked to quit.
            GC.Collect()

            Reference = Nothing

        End Try

    End Sub

    ''
    ' Code for deleting excel object and process
    ''
    Public Sub KillExcelObject(ByVal objDelExcel As Object, ByVal objDelWorkBook As Object)
        Try
            Dim lngIndex As Long
            Dim objSheet() As Object, objRow() As Object
            Dim colSheet As Object, colColumn As Object, colRow As Object, objRange As Object
            Dim objLink As Object, objCell As Object
            Dim colRowCell As Object, objTextCell As Object, objHyperlink As Object
            Dim strCelAdd As String, strCelVal As String
            Dim i, j As Long
            Dim NumSheet, NumCol As Integer
            Dim NumRows As Long
            Dim strSheetName As String


            ' Retrieve the collection of worksheets. 
            colSheet = objDelWorkBook.Worksheets

            ' Set up the array to hold the worksheet objects. 
            NumSheet = colSheet.count
            ' The array is sized one past the sheet count so the 1-based Excel indexes can be used
            ' directly.
            ReDim objSheet(NumSheet)

            For i = 1 To NumSheet - 1
                ' Get an object representation of each worksheet.
                '* Has to have the element argument to specify which worksheet. 
                objSheet(i) = colSheet(i)

                ' Get an object representation of each worksheet used range.
                ' This object has both row and column properties (collections).
                objRange = colSheet(i).UsedRange

                strSheetName = objSheet(i).name

                ' Get the objects own collection to pick information from.
                ' In this case columns and rows of the objects.
                colColumn = objRange.Columns
                NumCol = colColumn.Count

                Debug.WriteLine(i)

                colRow = objRange.Rows
                NumRows = colRow.Count

                ' So loop row by row to find the ones with 
                ' hyperlinks.
                ReDim objRow(NumRows)
                ' Excel collections are 1-based, so rows run from 1 to the row count.
                For j = 1 To NumRows
                    objRow(j) = colRow(j)

                    ' Cells(6) is the sixth cell counted from the left edge of the used range, not
                    ' always column F.
                    objCell = objRow(j).Cells(6)

                    objLink = objCell.Hyperlinks
                    If objLink.Count > 0 Then
                        objHyperlink = objCell.Hyperlinks(1)
                        strCelAdd = objHyperlink.Address
                        colRowCell = objRow(j).Cells
                        objTextCell = colRowCell(2)
                        strCelVal = objTextCell.Text

                        ' Child objects are released before their parent row so that no wrapper
                        ' outlives the object it came from.
                        ReleaseComObject(objTextCell)
                        ReleaseComObject(colRowCell)
                        ReleaseComObject(objHyperlink)
                    End If

                    ReleaseComObject(objLink)
                    ReleaseComObject(objCell)

                    ReleaseComObject(objRow(j))

                Next j
                ' Erase drops the array's references once each row has been released.
                Erase objRow

                'Cleanup column object
                ReleaseComObject(colColumn)
                ReleaseComObject(colRow)
                ReleaseComObject(objRange)
                ' Each sheet's range, rows and columns are released before the sheet itself.
                ReleaseComObject(objSheet(i))

            Next i
            Erase objSheet
            'Cleanup Sheet Object

            ReleaseComObject(colSheet)

            'Cleanup workbook
            objDelWorkBook.Close(False)
            ' The workbook was closed without saving just above. It is released before the
            ' application is told to quit.
            ReleaseComObject(objDelWorkBook)
            'Cleanup excel application
            objDelExcel.Quit()
            ReleaseComObject(objDelExcel)


        Catch ex As Exception
            MsgBox(ex.Message)
            MsgBox(ex.Source)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the return XML line by line into a fixed temp file and renames elements on the way,
    ''' then returns that file's path. Every call overwrites the previous output.
    ''' </summary>
    Public Function strNewXmlFile(ByVal strBaseFile As String) As String
        If Not System.IO.Directory.Exists("C:\Temp") Then System.IO.Directory.CreateDirectory("C:\Temp")

        'Find ScheduleBFLA
        Dim bln48Work As Boolean = False

        'Create temp File
        Using swPrintTaxes As New StreamWriter("C:\Temp\PrintXml.xml"), srBaseFile As New StreamReader(strBaseFile)

            Dim intCount As Integer
            Dim strEleName, strSplitFld, strPrevRowData As String, strRowData As String
            Dim pos As Short

            intCount = 0
            strEleName = "DeductSec48"
            Do
                'Get rtf data
                strRowData = srBaseFile.ReadLine

                'if Form is ScheduleBFLA, then deleting 'HP>' inside DeductSec48
                If InStr(strRowData, "ITRForm:ScheduleBFLA", CompareMethod.Binary) > 0 Then bln48Work = True

                ' strPrevRowData still holds the previous line here because it is updated only further down.
                ' The suffix taken from a "<ITRForm:Deduct..." line stays in use for later lines until
                ' another such line appears.
                pos = InStr(strPrevRowData, "<ITRForm:Deduct")
                If pos > 0 Then strSplitFld = Replace(Trim(strPrevRowData).Substring(pos + 2), ">", "")

                ' Once a ScheduleBFLA line has been seen, the flag stays on for every later line of
                ' the file.
                If bln48Work = True Then

                    If InStr(strRowData, "HP>") > 0 Or _
                    InStr(strRowData, "BusProfInclSpecProf>") > 0 Or _
                    InStr(strRowData, "STCG>") > 0 Or _
                    InStr(strRowData, "STCG>") > 0 Or _
                    InStr(strRowData, "LTCG>") > 0 Or _
                    InStr(strRowData, "OthSrcInclRaceHorse>") > 0 Then

                        ' Every ">" on the line gets a "1" before it, so "<ITRForm:HP>5</ITRForm:HP>"
                        ' becomes "<ITRForm:HP1>5</ITRForm:HP1>".
                        strRowData = Replace(strRowData, ">", "1>")
                    End If
                End If

                strPrevRowData = strRowData

                If InStr(strRowData, "<ITRForm:DeductSec48>") > 0 Then
                    intCount += 1
                    ' The counter changes only on an opening tag, so the closing tag on a later line
                    ' gets the same name: the first block becomes DeductSec481, the next DeductSec482.
                    strEleName = "DeductSec48" & intCount
                End If

                strRowData = Replace(strRowData, "DeductSec48", strEleName)
                strRowData = Replace(strRowData, "DedUs10Detail", "DedUs10Detail" & strSplitFld)
                'Create New Fle with EleName after  DeductSec48
                If InStr(strRowData, "DedFromUndertaking") > 0 Then
                    'Open Tag
                    swPrintTaxes.WriteLine(Space(10) & "<ITRForm:DedFromUnder>")
                    ' Each DedFromUndertaking line is wrapped in its own DedFromUnder element.
                    swPrintTaxes.WriteLine(Space(1) & strRowData)
                    'Close Tag
                    swPrintTaxes.WriteLine(Space(10) & "</ITRForm:DedFromUnder>")
                Else
                    swPrintTaxes.WriteLine(strRowData)
                End If

            Loop Until strRowData Is Nothing

            ' Flushing and closing release the output file so the returned path can be opened by the
            ' caller.
            swPrintTaxes.Flush()
            swPrintTaxes.Close()
            srBaseFile.Close()
        End Using

        Return "C:\Temp\PrintXml.xml"

    End Function

    ''' <summary>
    ''' Writes a fixed day-first short date format into the system default locale, then ends the
    ''' whole application, so the user has to start it again.
    ''' </summary>
    Public Sub ChangeDate()
        Dim intLCID As Integer
        Try
            'Secrets:- VB Say's Date=31/12/2007 & Excel Says Date=12/31/2007 etc
            'But windows does all nonsense. If u represent short date as  MM/dd/yyyy , u get as you normally get
            'But short date as ay other (yyyy/MM/dd) or LongLong date format , then Excel shows U<X during insert
            'Hence Changing short date format =  dd/MM/yyyy (Careful of / in date, windows manage it so in previous particular sequence
            'this constant indicate locales short date format(The format of date that you use)
            Const LOCALE_SSHORTDATE As Integer = 31
            Const sDate As String = "dd/MM/yyyy" 'look this format (Constant)

            ' Uses the system default locale, not the current user's.
            intLCID = GetSystemDefaultLCID() ' or System based on which country style

            SetLocaleInfo(intLCID, LOCALE_SSHORTDATE, sDate)
            MsgBox("Date Format Changed Successfully. Please run eTdsWizard again", MsgBoxStyle.Information)
            End

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Records the IDs of all spreadsheet processes that are already running. This must run before
    ''' automation starts so GetExcelProcess can tell the new process apart. Errors are ignored and
    ''' leave the list as far as it got.
    ''' </summary>
    Public Sub StoreExcelProcess()
        Dim blnLive As Boolean = False
        Dim proc() As Process
        ' Clearing first keeps IDs from an earlier run from being treated as existing processes.
        aryExcel.Clear()
        Try
            proc = Process.GetProcessesByName("Excel")
            Dim p As Process
            For Each p In proc
                aryExcel.Add(p.Id)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the first spreadsheet process whose ID is not in aryExcel. If none is new,
    ''' strProcessID keeps its old value.
    ''' </summary>
    Public Sub GetExcelProcess()
        Dim blnLive As Boolean = False
        Dim proc() As Process
        Try
            proc = Process.GetProcessesByName("Excel")
            Dim p As Process
            For Each p In proc
                If Not aryExcel.Contains(p.Id) Then
                    'Note only current Process id is stored but not process because time difference & interruptions will ensure different ids during every run  
                    strProcessID = p.Id
                    Exit Sub
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ends only the first running spreadsheet process whose ID matches. It uses mID when given,
    ''' otherwise strProcessID, and ignores errors.
    ''' </summary>
    Public Sub KillProcess(Optional ByVal mID As String = "")
        'End Process of excel by using ID & by using Active code Search name
        Dim blnLive As Boolean = False
        Dim proc() As Process, strID As String
        Try
            If mID = "" Then
                strID = strProcessID
            Else
                strID = mID
            End If
            proc = Process.GetProcessesByName("Excel")
            Dim p As Process
            For Each p In proc
                ' The string ID is converted for comparison with the integer process ID.
                If strID = p.Id Then
                    p.Kill()
                    Exit Sub
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Declare Function GetSystemDefaultLCID Lib "kernel32" () As Integer
    Public Declare Function SetLocaleInfo Lib "kernel32" Alias "SetLocaleInfoA" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As String) As Boolean

    ''' <summary>
    ''' Filled by StoreExcelProcess and read by GetExcelProcess. It holds boxed integer IDs, which
    ''' Contains compares by value.
    ''' </summary>
    Public aryExcel As New ArrayList
    Public mApplnVer As String
End Module
