Imports Microsoft.Office.Interop.Excel
Public Class frmWelcome

    Private objWorkBook As Object
    Dim strSheetname As String, strYN As String
    Dim strRows As String
    Dim strColumns As String
    Dim strFixedVar As String
    Dim strStatus As String
    Dim i As Integer
    Dim j As Integer
    Private objExcel As Object
    Dim blnRecitifed As Boolean = False
    Dim dsFields As New DataSet

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        btnSelect.Focus()

        ' Verify is attached here at run time rather than by Handles; adding a Handles clause as
        ' well would run it twice.
        AddHandler btnContinue.Click, AddressOf btnContinue_Click
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim Openfile As New OpenFileDialog
            ' The .xls filter is listed first, so the dialog opens showing only workbooks, while
            ' the second entry still lets any file be chosen.
            Openfile.Filter = "Excel File (*.xls)|*.xls|All Files (*.*)|*.*"
            If Openfile.ShowDialog() = DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                txtExcelFilePath.Text = Openfile.FileName
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub

    Private Sub frmWelcome_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            cmbFormNo.Items.Add("ITR5")
            cmbFormNo.Items.Add("ITR6")
            ' Index 1 is "ITR6", so that form type is preselected; the combo is a drop-down list,
            ' so the user can only switch between the two entries.
            cmbFormNo.SelectedIndex = 1
            ' Headers in the order AddError fills the columns.
            lvwError.Columns.Add("No.", 40)
            lvwError.Columns.Add("Sheet", 100)
            lvwError.Columns.Add("Row", 50)
            lvwError.Columns.Add("Column", 55)
            lvwError.Columns.Add("Formula in Sample", 225)
            lvwError.Columns.Add("Formula in File", 225)
            ' The reference sample workbook is expected in the executable's own folder rather than
            ' being chosen by the user.
            strExlFile = Application.StartupPath & "\Sample-ITR-0708.xls"
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Running count of rows added by AddError, also shown as each row's number; nothing in this
    ''' form resets it, so numbering continues across verifications.
    ''' </summary>
    Dim k As Short

    ''' <summary>
    ''' Adds one discrepancy row with the columns number, sheet, row, column, then the two values,
    ''' which differs from the parameter order. For example, the third call makes k 3, labels the
    ''' row "3" and checks Items(2).
    ''' </summary>
    Private Sub AddError(ByVal strSheet As String, ByVal strSource As String, ByVal strDest As String, ByVal mR As String, ByVal mC As String)
        k = k + 1

        Dim item As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(k.ToString)
        ' Lets each sub-item carry its own font or colour instead of inheriting the row's style.
        item.UseItemStyleForSubItems = False
        item.Text = k.ToString
        item.SubItems.Add(strSheet)
        item.SubItems.Add(mR)
        item.SubItems.Add(mC)
        item.SubItems.Add(strSource)
        item.SubItems.Add(strDest)

        lvwError.Items.AddRange(New System.Windows.Forms.ListViewItem() {item})
        ' k - 1 indexes the row just added only while every row in lvwError came through this
        ' method. Each new row starts checked, so all discrepancies are selected by default.
        lvwError.Items.Item(k - 1).Checked = True

    End Sub

    ''' <summary>
    ''' Compares every formula of each sample sheet's used range with the same cell of the
    ''' same-named sheet of the chosen workbook, and adds one row per difference.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim objSourceSheet As Object, objSheet As Object, objCell As Object
            Dim strFormula As String

            StoreExcelProcess()
            objExcel = CreateObject("Excel.Application")
            GetExcelProcess()
            objSourceWB = objExcel.Workbooks.Open(strExlFile)
            objWorkBook = objExcel.Workbooks.Open(txtExcelFilePath.Text)

            pb1.Maximum = objSourceWB.Worksheets.Count
            pb1.Value = 0
            pb1.Visible = True
            For i = 1 To objSourceWB.Worksheets.Count
                objSourceSheet = objSourceWB.Worksheets(i)
                strSheetname = objSourceSheet.Name
                objSheet = objWorkBook.Worksheets(strSheetname)
                For Each objCell In objSourceSheet.UsedRange.Cells
                    If objCell.HasFormula Then
                        strFormula = objSheet.Cells(objCell.Row, objCell.Column).Formula
                        If objCell.Formula <> strFormula Then AddError(strSheetname, objCell.Formula, strFormula, objCell.Row, objCell.Column)
                    End If
                Next
                pb1.Value = i
                pb1.Refresh()
            Next
            lvwError.Visible = True

            objSourceWB.Close(False)
            objWorkBook.Close(False)
            objExcel.Quit()
            KillProcess()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmWelcome_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing the window ends the whole application, not just this form. Mono's
        ' Application.Exit raises Closing again, so the second time it is not called.
        Static blnExiting As Boolean
        If blnExiting Then Exit Sub
        blnExiting = True
        Application.Exit()
    End Sub

    Private Sub btnSelect_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim Openfile As New OpenFileDialog
            Openfile.Filter = "Excel File (*.xls)|*.xls|All Files (*.*)|*.*"
            If Openfile.ShowDialog() = DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                txtExcelFilePath.Text = Openfile.FileName
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private objSourceWB As Object
    Private objExcel1 As Object

    Private Sub frmWelcome_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        btnSelect.Focus()
    End Sub

    ''' <summary>
    ''' Together with the Activated handler, focus starts on Browse and moves to Verify as soon as
    ''' Browse loses it, such as after a file is picked.
    ''' </summary>
    Private Sub btnSelect_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.LostFocus
        btnContinue.Focus()
    End Sub
End Class
