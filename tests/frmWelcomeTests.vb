' Drives frmWelcome through its controls and checks what it shows in cmbFormNo and lvwError.
' Workbooks for Verify are copies of the sample file, changed through NPOI and written to
' temporary files, so the sample itself is never altered.
Imports NPOI.SS.UserModel

Public Class frmWelcomeTests

    ''' <summary>
    ''' The sample workbook beside the program. The test host's StartupPath is not the program's
    ''' folder, so Verify's tests point strExlFile here after Load.
    ''' </summary>
    Private ReadOnly strSample As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample-ITR-0708.xls")

    ''' <summary>
    ''' A copy of the sample workbook with changeCopy applied to it.
    ''' </summary>
    Private Function CopyOfSample(ByVal changeCopy As Action(Of IWorkbook)) As String
        ' The sample is read into memory and its stream is closed before the change is applied.
        Dim objBook As IWorkbook
        Using stmSample As New FileStream(strSample, FileMode.Open, FileAccess.Read)
            objBook = WorkbookFactory.Create(stmSample)
        End Using
        changeCopy(objBook)
        Dim strCopy As String = Path.GetTempFileName()
        Using stmCopy As New FileStream(strCopy, FileMode.Create)
            objBook.Write(stmCopy)
        End Using
        Return strCopy
    End Function

    <Fact>
    Public Sub StartOffersBothFormsWithITR6Chosen()
        Using frm As New frmWelcome
            frm.Show()
            Assert.Equal(New Object() {"ITR5", "ITR6"}, frm.cmbFormNo.Items.Cast(Of Object).ToArray())
            Assert.Equal("ITR6", frm.cmbFormNo.SelectedItem)
        End Using
    End Sub

    <Fact>
    Public Sub VerifyListsEachChangedFormulaAndNumbersOnAcrossRuns()
        Using frm As New frmWelcome
            frm.Show()
            strExlFile = strSample
            frm.txtExcelFilePath.Text = CopyOfSample(Sub(objBook) Return)
            frm.btnContinue.PerformClick()
            Assert.Empty(frm.lvwError.Items)

            ' Row 2, cell 1 in NPOI's zero-based numbering is B3, which the list reports as row
            ' "3" and column "2".
            frm.txtExcelFilePath.Text = CopyOfSample(Sub(objBook) objBook.GetSheet("Tax").GetRow(2).GetCell(1).SetCellFormula("B1*10%"))
            ' Two runs on the same copy give two entries numbered 1 and 2, so numbering continues
            ' from the earlier run.
            frm.btnContinue.PerformClick()
            frm.btnContinue.PerformClick()
            Assert.True(frm.lvwError.Visible)
            Assert.Equal(2, frm.lvwError.Items.Count)
            For intRow As Integer = 0 To 1
                Dim item As System.Windows.Forms.ListViewItem = frm.lvwError.Items(intRow)
                ' Expected columns are number, sheet, row, column, the sample's formula and the
                ' copy's formula.
                Assert.Equal({(intRow + 1).ToString, "Tax", "3", "2", "=IF(B1>B2,ROUND((B1-B2)*10%,0),0)", "=B1*10%"}, item.SubItems.Cast(Of System.Windows.Forms.ListViewItem.ListViewSubItem).Select(Function(objSub) objSub.Text).ToArray())
                Assert.True(item.Checked)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CancelClosesTheWindow()
        ' No Using here, because pressing btnExit is expected to dispose the form.
        Dim frm As New frmWelcome
        frm.Show()
        frm.btnExit.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub
End Class
