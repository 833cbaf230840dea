Imports Microsoft.Office.Interop

Public Class frmWelcome
#Region "Declación"
    Private objWorkBook As Object
    Private strSheetname, strYN, strRows, strColumns, strFixedVar, strStatus As String
    Private i, j As Integer
    Private objExcel As Object
    Private blnRecitifed As Boolean = False
    Private dsFields As New DataSet
    Private objSourceWB, objExcel1 As Object
    Private k As Short
#End Region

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
            Dim objDlg As New OpenFileDialog
            objDlg.Filter = "Excel File (*.xls)|*.xls|All Files (*.*)|*.*"
            If objDlg.ShowDialog() = DialogResult.OK Then
                Cursor = Cursors.WaitCursor
                txtExcelFilePath.Text = objDlg.FileName
                Cursor = Cursors.Default
            End If
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        System.Windows.Forms.Application.Exit()
    End Sub

    Private Sub frmWelcome_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            cmbFormNo.Items.Add("ITR5")
            cmbFormNo.Items.Add("ITR6")
            ' Index 1 makes ITR6 the default, so it depends on the order of the Add calls.
            cmbFormNo.SelectedIndex = 1
            ' The sample workbook is expected beside the running executable.
            strExlFile = System.Windows.Forms.Application.StartupPath & "\Sample-ITR-0910.xls"
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Columns come out as number, sheet, row, column, source, dest, which is not the parameter
    ''' order.
    ''' </summary>
    Private Sub AddError(ByVal strSheet As String, ByVal strSource As String, ByVal strDest As String, ByVal mR As String, ByVal mC As String)
        Dim a As ListViewItem
        k = k + 1
        a = New ListViewItem(k.ToString)
        a.UseItemStyleForSubItems = False
        a.Text = k.ToString
        a.SubItems.Add(strSheet)
        a.SubItems.Add(mR)
        a.SubItems.Add(mC)
        a.SubItems.Add(strSource)
        a.SubItems.Add(strDest)
        lvwError.Items.AddRange(New ListViewItem() {a})
        ' Index k - 1 finds the new row only while the list holds exactly k items, so rows must
        ' not be removed or added elsewhere without resetting k. Each new difference starts
        ' checked.
        lvwError.Items(k - 1).Checked = True
    End Sub
    Private Sub frmWelcome_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing this dialog ends the whole application, not just the form.
        System.Windows.Forms.Application.Exit()
    End Sub

    Private Sub btnSelect_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim objDlg As New OpenFileDialog
            objDlg.Filter = "Excel File (*.xls)|*.xls|All Files (*.*)|*.*"
            If objDlg.ShowDialog() = DialogResult.OK Then
                Cursor = Cursors.WaitCursor
                txtExcelFilePath.Text = objDlg.FileName
                Cursor = Cursors.Default
            End If
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub

    Private Sub frmWelcome_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        btnSelect.Focus()
    End Sub

    Private Sub btnSelect_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.LostFocus
        ' Leaving Browse always moves focus to Verify, whatever the tab order says.
        btnContinue.Focus()
    End Sub
End Class
