Partial Class frmWelcome
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWelcome))
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnContinue = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lvwError = New System.Windows.Forms.ListView
        Me.pb1 = New System.Windows.Forms.ProgressBar
        Me.cmbFormNo = New System.Windows.Forms.ComboBox
        Me.lblFormNo = New System.Windows.Forms.Label
        Me.txtExcelFilePath = New System.Windows.Forms.TextBox
        Me.btnSelect = New System.Windows.Forms.Button
        Me.lblExcelPath = New System.Windows.Forms.Label
        Me.btnExit = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label1.Location = New System.Drawing.Point(14, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(446, 22)
        Me.Label1.TabIndex = 2
        '
        'btnContinue
        '
        Me.btnContinue.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnContinue.Location = New System.Drawing.Point(581, 328)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(72, 23)
        Me.btnContinue.TabIndex = 5
        Me.btnContinue.Text = "&Verify"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lvwError)
        Me.Panel1.Controls.Add(Me.pb1)
        Me.Panel1.Controls.Add(Me.cmbFormNo)
        Me.Panel1.Controls.Add(Me.lblFormNo)
        Me.Panel1.Controls.Add(Me.txtExcelFilePath)
        Me.Panel1.Controls.Add(Me.btnSelect)
        Me.Panel1.Controls.Add(Me.lblExcelPath)
        Me.Panel1.Location = New System.Drawing.Point(12, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(715, 282)
        Me.Panel1.TabIndex = 0
        '
        'lvwError
        '
        Me.lvwError.CheckBoxes = True
        Me.lvwError.FullRowSelect = True
        Me.lvwError.GridLines = True
        Me.lvwError.HideSelection = False
        Me.lvwError.Location = New System.Drawing.Point(3, 3)
        Me.lvwError.Name = "lvwError"
        Me.lvwError.Size = New System.Drawing.Size(705, 256)
        Me.lvwError.TabIndex = 31
        Me.lvwError.UseCompatibleStateImageBehavior = False
        Me.lvwError.View = System.Windows.Forms.View.Details
        Me.lvwError.Visible = False
        '
        'pb1
        '
        Me.pb1.Location = New System.Drawing.Point(16, 265)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(693, 10)
        Me.pb1.TabIndex = 30
        Me.pb1.Visible = False
        '
        'cmbFormNo
        '
        Me.cmbFormNo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormNo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormNo.Location = New System.Drawing.Point(176, 24)
        Me.cmbFormNo.Name = "cmbFormNo"
        Me.cmbFormNo.Size = New System.Drawing.Size(121, 23)
        Me.cmbFormNo.TabIndex = 1
        '
        'lblFormNo
        '
        Me.lblFormNo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormNo.Location = New System.Drawing.Point(32, 29)
        Me.lblFormNo.Name = "lblFormNo"
        Me.lblFormNo.Size = New System.Drawing.Size(120, 18)
        Me.lblFormNo.TabIndex = 22
        Me.lblFormNo.Text = "Form No."
        '
        'txtExcelFilePath
        '
        Me.txtExcelFilePath.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExcelFilePath.Location = New System.Drawing.Point(176, 53)
        Me.txtExcelFilePath.Name = "txtExcelFilePath"
        Me.txtExcelFilePath.Size = New System.Drawing.Size(262, 21)
        Me.txtExcelFilePath.TabIndex = 21
        '
        'btnSelect
        '
        Me.btnSelect.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelect.Location = New System.Drawing.Point(444, 53)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(60, 20)
        Me.btnSelect.TabIndex = 4
        Me.btnSelect.Text = "&Browse"
        '
        'lblExcelPath
        '
        Me.lblExcelPath.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExcelPath.Location = New System.Drawing.Point(32, 59)
        Me.lblExcelPath.Name = "lblExcelPath"
        Me.lblExcelPath.Size = New System.Drawing.Size(120, 18)
        Me.lblExcelPath.TabIndex = 19
        Me.lblExcelPath.Text = "Select MS Excel File  "
        '
        'btnExit
        '
        Me.btnExit.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(655, 328)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(72, 23)
        Me.btnExit.TabIndex = 4
        Me.btnExit.Text = "&Cancel"
        '
        'frmWelcome
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(739, 356)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmWelcome"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Verify Formula in Excel Sheets"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
