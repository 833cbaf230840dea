' The Excel stand-in. Excel is a host program and is not rebuilt here: CreateObject("Excel.Application")
' makes the class below, which has only the members that Verify calls and reads the real workbook file
' through NPOI.
Imports System.IO
Imports NPOI.SS.UserModel

Namespace Excel

    <System.Runtime.InteropServices.ProgId("Excel.Application")> _
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks

        Public Sub Quit()
            ' Nothing runs outside this process, so there is nothing to end.
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(ByVal Filename As String) As Workbook
            Using stmFile As New FileStream(Filename, FileMode.Open, FileAccess.Read)
                Return New Workbook(WorkbookFactory.Create(stmFile))
            End Using
        End Function
    End Class

    Public Class Workbook
        Private mBook As IWorkbook

        Public Sub New(ByVal objBook As IWorkbook)
            mBook = objBook
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(mBook)
            End Get
        End Property

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            mBook.Close()
        End Sub
    End Class

    Public Class Sheets
        Private mBook As IWorkbook

        Public Sub New(ByVal objBook As IWorkbook)
            mBook = objBook
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mBook.NumberOfSheets
            End Get
        End Property

        ''' <summary>
        ''' A sheet by its 1-based position or by its name.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                Dim intIndex As Integer
                If TypeOf Index Is String Then
                    intIndex = mBook.GetSheetIndex(CStr(Index))
                Else
                    intIndex = CInt(Index) - 1
                End If
                If intIndex < 0 Or intIndex >= mBook.NumberOfSheets Then Throw New ArgumentException("Subscript out of range: no sheet " & Index.ToString)
                Return New Worksheet(mBook.GetSheetAt(intIndex))
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private mSheet As ISheet

        Public Sub New(ByVal objSheet As ISheet)
            mSheet = objSheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mSheet.SheetName
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(mSheet, RowIndex, ColumnIndex, RowIndex, ColumnIndex)
            End Get
        End Property

        ''' <summary>
        ''' The rectangle from the first to the last row and column that hold cells; A1 on an empty sheet.
        ''' </summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim intFirstColumn As Integer = Integer.MaxValue, intLastColumn As Integer = 0
                For intRow As Integer = mSheet.FirstRowNum To mSheet.LastRowNum
                    Dim objRow As IRow = mSheet.GetRow(intRow)
                    If objRow IsNot Nothing AndAlso objRow.LastCellNum > 0 Then
                        intFirstColumn = Math.Min(intFirstColumn, objRow.FirstCellNum)
                        intLastColumn = Math.Max(intLastColumn, objRow.LastCellNum)
                    End If
                Next
                If intLastColumn = 0 Then Return New Range(mSheet, 1, 1, 1, 1)
                Return New Range(mSheet, mSheet.FirstRowNum + 1, intFirstColumn + 1, mSheet.LastRowNum + 1, intLastColumn)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A rectangle of cells, 1-based as in Excel. HasFormula and Formula read its top-left cell.
    ''' </summary>
    Public Class Range
        Implements IEnumerable

        Private mSheet As ISheet
        Private mFirstRow, mFirstColumn, mLastRow, mLastColumn As Integer

        Public Sub New(ByVal objSheet As ISheet, ByVal intFirstRow As Integer, ByVal intFirstColumn As Integer, ByVal intLastRow As Integer, ByVal intLastColumn As Integer)
            mSheet = objSheet
            mFirstRow = intFirstRow
            mFirstColumn = intFirstColumn
            mLastRow = intLastRow
            mLastColumn = intLastColumn
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return mFirstRow
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return mFirstColumn
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property Cell As ICell
            Get
                Dim objRow As IRow = mSheet.GetRow(mFirstRow - 1)
                If objRow Is Nothing Then Return Nothing
                Return objRow.GetCell(mFirstColumn - 1)
            End Get
        End Property

        Public ReadOnly Property HasFormula As Boolean
            Get
                Dim objCell As ICell = Cell
                Return objCell IsNot Nothing AndAlso objCell.CellType = CellType.Formula
            End Get
        End Property

        ''' <summary>
        ''' "=" and the formula for a formula cell, else the cell's value as text ("" when empty).
        ''' </summary>
        Public ReadOnly Property Formula As String
            Get
                Dim objCell As ICell = Cell
                If objCell Is Nothing Then Return ""
                If objCell.CellType = CellType.Formula Then Return "=" & objCell.CellFormula
                Return objCell.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Each cell of the rectangle, row by row.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim colCells As New List(Of Range)
            For intRow As Integer = mFirstRow To mLastRow
                For intColumn As Integer = mFirstColumn To mLastColumn
                    colCells.Add(New Range(mSheet, intRow, intColumn, intRow, intColumn))
                Next
            Next
            Return colCells.GetEnumerator()
        End Function
    End Class
End Namespace
