Namespace Print
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintTemplate
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PageTemplate As ESRI.ArcGIS.Controls.AxPageLayoutControl
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents lstGeneral As System.Windows.Forms.ListBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstCustom As System.Windows.Forms.ListBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnAddToTemplate As System.Windows.Forms.Button
    Friend WithEvents rdoCustom As System.Windows.Forms.RadioButton
    Friend WithEvents rdoGeneral As System.Windows.Forms.RadioButton
    Private WithEvents contextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Private WithEvents 删除模板ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    'Windows Form 设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程为 Windows Form 设计器所必需的
    '可以使用 Windows Form 设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintTemplate))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.PageTemplate = New ESRI.ArcGIS.Controls.AxPageLayoutControl()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lstGeneral = New System.Windows.Forms.ListBox()
        Me.contextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.删除模板ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lstCustom = New System.Windows.Forms.ListBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnAddToTemplate = New System.Windows.Forms.Button()
        Me.rdoCustom = New System.Windows.Forms.RadioButton()
        Me.rdoGeneral = New System.Windows.Forms.RadioButton()
        CType(Me.PageTemplate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.contextMenuStrip1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "*.mxt"
        Me.OpenFileDialog1.Filter = "打印模板文件(*.mxt)|*.mxt"
        Me.OpenFileDialog1.ShowHelp = True
        Me.OpenFileDialog1.Title = "浏览打印模板文件..."
        '
        'PageTemplate
        '
        Me.PageTemplate.Location = New System.Drawing.Point(276, 10)
        Me.PageTemplate.Name = "PageTemplate"
        Me.PageTemplate.OcxState = CType(resources.GetObject("PageTemplate.OcxState"), System.Windows.Forms.AxHost.State)
        Me.PageTemplate.Size = New System.Drawing.Size(248, 272)
        Me.PageTemplate.TabIndex = 7
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnCancel.Location = New System.Drawing.Point(292, 291)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "退出"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnOK.Location = New System.Drawing.Point(180, 291)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "打开"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TabControl1)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(263, 279)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "打印模板选择"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 17)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(257, 259)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lstGeneral)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(249, 234)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "预定义"
        '
        'lstGeneral
        '
        Me.lstGeneral.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstGeneral.ContextMenuStrip = Me.contextMenuStrip1
        Me.lstGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstGeneral.ItemHeight = 12
        Me.lstGeneral.Location = New System.Drawing.Point(0, 0)
        Me.lstGeneral.Name = "lstGeneral"
        Me.lstGeneral.Size = New System.Drawing.Size(249, 230)
        Me.lstGeneral.Sorted = True
        Me.lstGeneral.TabIndex = 0
        '
        'contextMenuStrip1
        '
        Me.contextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.删除模板ToolStripMenuItem})
        Me.contextMenuStrip1.Name = "contextMenuStrip1"
        Me.contextMenuStrip1.Size = New System.Drawing.Size(123, 26)
        '
        '删除模板ToolStripMenuItem
        '
        Me.删除模板ToolStripMenuItem.Name = "删除模板ToolStripMenuItem"
        Me.删除模板ToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.删除模板ToolStripMenuItem.Text = "删除模板"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstCustom)
        Me.TabPage2.Location = New System.Drawing.Point(4, 21)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(249, 234)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "自定义"
        '
        'lstCustom
        '
        Me.lstCustom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstCustom.ContextMenuStrip = Me.contextMenuStrip1
        Me.lstCustom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstCustom.ItemHeight = 12
        Me.lstCustom.Location = New System.Drawing.Point(0, 0)
        Me.lstCustom.Name = "lstCustom"
        Me.lstCustom.Size = New System.Drawing.Size(249, 230)
        Me.lstCustom.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 21)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(249, 234)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "从磁盘获取..."
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnBrowse)
        Me.GroupBox3.Controls.Add(Me.txtFileName)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 24)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(232, 80)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "打印模板文件浏览"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(176, 16)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(40, 24)
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "浏览"
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(8, 48)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(216, 21)
        Me.txtFileName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "打印模板文件"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnAddToTemplate)
        Me.GroupBox2.Controls.Add(Me.rdoCustom)
        Me.GroupBox2.Controls.Add(Me.rdoGeneral)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 120)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(232, 80)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "添加到模板集"
        '
        'btnAddToTemplate
        '
        Me.btnAddToTemplate.Location = New System.Drawing.Point(120, 48)
        Me.btnAddToTemplate.Name = "btnAddToTemplate"
        Me.btnAddToTemplate.Size = New System.Drawing.Size(88, 24)
        Me.btnAddToTemplate.TabIndex = 4
        Me.btnAddToTemplate.Text = "添加到模板集"
        '
        'rdoCustom
        '
        Me.rdoCustom.Checked = True
        Me.rdoCustom.Location = New System.Drawing.Point(8, 48)
        Me.rdoCustom.Name = "rdoCustom"
        Me.rdoCustom.Size = New System.Drawing.Size(64, 20)
        Me.rdoCustom.TabIndex = 1
        Me.rdoCustom.TabStop = True
        Me.rdoCustom.Text = "自定义"
        '
        'rdoGeneral
        '
        Me.rdoGeneral.Location = New System.Drawing.Point(8, 22)
        Me.rdoGeneral.Name = "rdoGeneral"
        Me.rdoGeneral.Size = New System.Drawing.Size(72, 20)
        Me.rdoGeneral.TabIndex = 0
        Me.rdoGeneral.Text = "预定义"
        '
        'frmPrintTemplate
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(528, 318)
        Me.Controls.Add(Me.PageTemplate)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintTemplate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "打印模板"
        CType(Me.PageTemplate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.contextMenuStrip1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
