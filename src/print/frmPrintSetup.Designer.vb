Namespace Print
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSetup
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PageViewCtl As ESRI.ArcGIS.Controls.AxPageLayoutControl
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cboMapPageSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMapPageWidth As System.Windows.Forms.TextBox
    Friend WithEvents txtMapPageLength As System.Windows.Forms.TextBox
    Friend WithEvents rdoMapPageLandscape As System.Windows.Forms.RadioButton
    Friend WithEvents rdoMapPagePortrait As System.Windows.Forms.RadioButton
    Friend WithEvents cboMapPageUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkSameAsPrinter As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtPaperSize As System.Windows.Forms.TextBox
    Friend WithEvents txtPaperSource As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtDirection As System.Windows.Forms.TextBox
    Friend WithEvents btnPageSettings As System.Windows.Forms.Button
    Friend WithEvents cboPrinterName As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnPrinterProp As System.Windows.Forms.Button
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer = Nothing

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintSetup))
        Me.PageViewCtl = New ESRI.ArcGIS.Controls.AxPageLayoutControl
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.cboMapPageSize = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtMapPageWidth = New System.Windows.Forms.TextBox
        Me.txtMapPageLength = New System.Windows.Forms.TextBox
        Me.rdoMapPageLandscape = New System.Windows.Forms.RadioButton
        Me.rdoMapPagePortrait = New System.Windows.Forms.RadioButton
        Me.cboMapPageUnit = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.chkSameAsPrinter = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtPaperSize = New System.Windows.Forms.TextBox
        Me.txtPaperSource = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtDirection = New System.Windows.Forms.TextBox
        Me.btnPageSettings = New System.Windows.Forms.Button
        Me.cboPrinterName = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnPrinterProp = New System.Windows.Forms.Button
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog
        CType(Me.PageViewCtl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PageViewCtl
        '
        Me.PageViewCtl.Location = New System.Drawing.Point(264, 11)
        Me.PageViewCtl.Name = "PageViewCtl"
        Me.PageViewCtl.OcxState = CType(resources.GetObject("PageViewCtl.OcxState"), System.Windows.Forms.AxHost.State)
        Me.PageViewCtl.Size = New System.Drawing.Size(272, 344)
        Me.PageViewCtl.TabIndex = 13
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnCancel.Location = New System.Drawing.Point(352, 363)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 24)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "取消"
        '
        'btnApply
        '
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnApply.Location = New System.Drawing.Point(256, 363)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(64, 24)
        Me.btnApply.TabIndex = 11
        Me.btnApply.Text = "应用"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnOK.Location = New System.Drawing.Point(168, 363)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "确定"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Controls.Add(Me.chkSameAsPrinter)
        Me.GroupBox3.Location = New System.Drawing.Point(1, 168)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(258, 190)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "地图页面设置"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cboMapPageSize)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.txtMapPageWidth)
        Me.GroupBox4.Controls.Add(Me.txtMapPageLength)
        Me.GroupBox4.Controls.Add(Me.rdoMapPageLandscape)
        Me.GroupBox4.Controls.Add(Me.rdoMapPagePortrait)
        Me.GroupBox4.Controls.Add(Me.cboMapPageUnit)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Enabled = False
        Me.GroupBox4.Location = New System.Drawing.Point(8, 48)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(240, 136)
        Me.GroupBox4.TabIndex = 10
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "自定义页面大小"
        '
        'cboMapPageSize
        '
        Me.cboMapPageSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMapPageSize.Items.AddRange(New Object() {"Letter", "Legal", "Tabloid", "C", "D", "E", "A5", "A4", "A3", "A2", "A1", "A0", "CUSTOM"})
        Me.cboMapPageSize.Location = New System.Drawing.Point(56, 24)
        Me.cboMapPageSize.Name = "cboMapPageSize"
        Me.cboMapPageSize.Size = New System.Drawing.Size(168, 20)
        Me.cboMapPageSize.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "大小"
        '
        'txtMapPageWidth
        '
        Me.txtMapPageWidth.Location = New System.Drawing.Point(56, 80)
        Me.txtMapPageWidth.Name = "txtMapPageWidth"
        Me.txtMapPageWidth.Size = New System.Drawing.Size(90, 21)
        Me.txtMapPageWidth.TabIndex = 12
        '
        'txtMapPageLength
        '
        Me.txtMapPageLength.Location = New System.Drawing.Point(56, 56)
        Me.txtMapPageLength.Name = "txtMapPageLength"
        Me.txtMapPageLength.Size = New System.Drawing.Size(90, 21)
        Me.txtMapPageLength.TabIndex = 11
        '
        'rdoMapPageLandscape
        '
        Me.rdoMapPageLandscape.Location = New System.Drawing.Point(152, 104)
        Me.rdoMapPageLandscape.Name = "rdoMapPageLandscape"
        Me.rdoMapPageLandscape.Size = New System.Drawing.Size(64, 24)
        Me.rdoMapPageLandscape.TabIndex = 10
        Me.rdoMapPageLandscape.Text = "横向"
        '
        'rdoMapPagePortrait
        '
        Me.rdoMapPagePortrait.Checked = True
        Me.rdoMapPagePortrait.Location = New System.Drawing.Point(64, 104)
        Me.rdoMapPagePortrait.Name = "rdoMapPagePortrait"
        Me.rdoMapPagePortrait.Size = New System.Drawing.Size(64, 24)
        Me.rdoMapPagePortrait.TabIndex = 9
        Me.rdoMapPagePortrait.TabStop = True
        Me.rdoMapPagePortrait.Text = "纵向"
        '
        'cboMapPageUnit
        '
        Me.cboMapPageUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMapPageUnit.Items.AddRange(New Object() {"英寸", "厘米", "毫米", "米"})
        Me.cboMapPageUnit.Location = New System.Drawing.Point(152, 70)
        Me.cboMapPageUnit.Name = "cboMapPageUnit"
        Me.cboMapPageUnit.Size = New System.Drawing.Size(72, 20)
        Me.cboMapPageUnit.TabIndex = 8
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 108)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(29, 12)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "方向"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(8, 82)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(29, 12)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "宽度"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(8, 56)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(29, 12)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "长度"
        '
        'chkSameAsPrinter
        '
        Me.chkSameAsPrinter.Checked = True
        Me.chkSameAsPrinter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSameAsPrinter.Location = New System.Drawing.Point(10, 20)
        Me.chkSameAsPrinter.Name = "chkSameAsPrinter"
        Me.chkSameAsPrinter.Size = New System.Drawing.Size(168, 24)
        Me.chkSameAsPrinter.TabIndex = 0
        Me.chkSameAsPrinter.Text = "使用和打印机一致的设置"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.cboPrinterName)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.btnPrinterProp)
        Me.GroupBox1.Location = New System.Drawing.Point(1, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(259, 158)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "打印机设置"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtPaperSize)
        Me.GroupBox2.Controls.Add(Me.txtPaperSource)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.txtDirection)
        Me.GroupBox2.Controls.Add(Me.btnPageSettings)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 45)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(240, 107)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "纸张"
        '
        'txtPaperSize
        '
        Me.txtPaperSize.BackColor = System.Drawing.SystemColors.Info
        Me.txtPaperSize.Location = New System.Drawing.Point(48, 20)
        Me.txtPaperSize.Name = "txtPaperSize"
        Me.txtPaperSize.ReadOnly = True
        Me.txtPaperSize.Size = New System.Drawing.Size(184, 21)
        Me.txtPaperSize.TabIndex = 17
        '
        'txtPaperSource
        '
        Me.txtPaperSource.BackColor = System.Drawing.SystemColors.Info
        Me.txtPaperSource.Location = New System.Drawing.Point(48, 46)
        Me.txtPaperSource.Name = "txtPaperSource"
        Me.txtPaperSource.ReadOnly = True
        Me.txtPaperSource.Size = New System.Drawing.Size(184, 21)
        Me.txtPaperSource.TabIndex = 16
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 80)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(29, 12)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "方向"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 51)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(29, 12)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "来源"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 23)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 12)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "大小"
        '
        'txtDirection
        '
        Me.txtDirection.BackColor = System.Drawing.SystemColors.Info
        Me.txtDirection.Location = New System.Drawing.Point(48, 76)
        Me.txtDirection.Name = "txtDirection"
        Me.txtDirection.ReadOnly = True
        Me.txtDirection.Size = New System.Drawing.Size(58, 21)
        Me.txtDirection.TabIndex = 15
        '
        'btnPageSettings
        '
        Me.btnPageSettings.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnPageSettings.Location = New System.Drawing.Point(164, 75)
        Me.btnPageSettings.Name = "btnPageSettings"
        Me.btnPageSettings.Size = New System.Drawing.Size(64, 24)
        Me.btnPageSettings.TabIndex = 8
        Me.btnPageSettings.Text = "页面设置"
        '
        'cboPrinterName
        '
        Me.cboPrinterName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinterName.DropDownWidth = 185
        Me.cboPrinterName.Location = New System.Drawing.Point(64, 18)
        Me.cboPrinterName.Name = "cboPrinterName"
        Me.cboPrinterName.Size = New System.Drawing.Size(136, 20)
        Me.cboPrinterName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "名称"
        '
        'btnPrinterProp
        '
        Me.btnPrinterProp.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnPrinterProp.Location = New System.Drawing.Point(210, 16)
        Me.btnPrinterProp.Name = "btnPrinterProp"
        Me.btnPrinterProp.Size = New System.Drawing.Size(40, 24)
        Me.btnPrinterProp.TabIndex = 6
        Me.btnPrinterProp.Text = "属性"
        '
        'PrintDialog1
        '
        Me.PrintDialog1.Document = Me.PrintDocument1
        '
        'PageSetupDialog1
        '
        Me.PageSetupDialog1.Document = Me.PrintDocument1
        '
        'frmPrintSetup
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(536, 390)
        Me.Controls.Add(Me.PageViewCtl)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "页面和打印机设置"
        CType(Me.PageViewCtl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
