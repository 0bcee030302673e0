Namespace Print
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSelect
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboPrintScale As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoTemplate As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCustom As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDefault As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNormal As System.Windows.Forms.RadioButton

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cboPrintScale = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rdoTemplate = New System.Windows.Forms.RadioButton
        Me.rdoCustom = New System.Windows.Forms.RadioButton
        Me.rdoDefault = New System.Windows.Forms.RadioButton
        Me.rdoNormal = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnCancel.Location = New System.Drawing.Point(169, 138)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(48, 28)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "取消"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnOK.Location = New System.Drawing.Point(73, 138)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(48, 28)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "确定"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboPrintScale)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.rdoNormal)
        Me.GroupBox1.Location = New System.Drawing.Point(1, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(310, 124)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "打印方式"
        '
        'cboPrintScale
        '
        Me.cboPrintScale.Items.AddRange(New Object() {"500", "2000", "10000", "50000", "100000"})
        Me.cboPrintScale.Location = New System.Drawing.Point(90, 59)
        Me.cboPrintScale.Name = "cboPrintScale"
        Me.cboPrintScale.Size = New System.Drawing.Size(72, 20)
        Me.cboPrintScale.TabIndex = 7
        Me.cboPrintScale.Text = "500"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(64, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 12)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "1："
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 63)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "比例尺 "
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rdoTemplate)
        Me.GroupBox2.Controls.Add(Me.rdoCustom)
        Me.GroupBox2.Controls.Add(Me.rdoDefault)
        Me.GroupBox2.Location = New System.Drawing.Point(168, 20)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(136, 92)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "打印设置"
        '
        'rdoTemplate
        '
        Me.rdoTemplate.Checked = True
        Me.rdoTemplate.Location = New System.Drawing.Point(8, 36)
        Me.rdoTemplate.Name = "rdoTemplate"
        Me.rdoTemplate.Size = New System.Drawing.Size(104, 24)
        Me.rdoTemplate.TabIndex = 0
        Me.rdoTemplate.TabStop = True
        Me.rdoTemplate.Text = "选择打印模板"
        '
        'rdoCustom
        '
        Me.rdoCustom.Location = New System.Drawing.Point(8, 60)
        Me.rdoCustom.Name = "rdoCustom"
        Me.rdoCustom.Size = New System.Drawing.Size(120, 24)
        Me.rdoCustom.TabIndex = 1
        Me.rdoCustom.Text = "自定义打印设置"
        '
        'rdoDefault
        '
        Me.rdoDefault.Location = New System.Drawing.Point(8, 12)
        Me.rdoDefault.Name = "rdoDefault"
        Me.rdoDefault.Size = New System.Drawing.Size(104, 24)
        Me.rdoDefault.TabIndex = 0
        Me.rdoDefault.Text = "使用默认模板"
        '
        'rdoNormal
        '
        Me.rdoNormal.Checked = True
        Me.rdoNormal.Location = New System.Drawing.Point(8, 26)
        Me.rdoNormal.Name = "rdoNormal"
        Me.rdoNormal.Size = New System.Drawing.Size(104, 24)
        Me.rdoNormal.TabIndex = 0
        Me.rdoNormal.TabStop = True
        Me.rdoNormal.Text = "普通图打印"
        '
        'frmPrintSelect
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(323, 174)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "打印选择"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
