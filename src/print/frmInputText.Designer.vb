Namespace Print
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInputText
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInputText))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.btnApply = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.cboFont = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cboSize = New System.Windows.Forms.ComboBox
        Me.picText = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.tblAlign = New System.Windows.Forms.ToolBar
        Me.tblAlign_Left = New System.Windows.Forms.ToolBarButton
        Me.tblAlign_Center = New System.Windows.Forms.ToolBarButton
        Me.tblAlign_Right = New System.Windows.Forms.ToolBarButton
        Me.tblAlign_Full = New System.Windows.Forms.ToolBarButton
        Me.tblFontStyle = New System.Windows.Forms.ToolBar
        Me.tblFontStyle_Bold = New System.Windows.Forms.ToolBarButton
        Me.tblFontStyle_Italic = New System.Windows.Forms.ToolBarButton
        Me.tblFontStyle_Underline = New System.Windows.Forms.ToolBarButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.numLeading = New System.Windows.Forms.NumericUpDown
        Me.Label9 = New System.Windows.Forms.Label
        Me.numCharacter = New System.Windows.Forms.NumericUpDown
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtInputText = New System.Windows.Forms.TextBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.picText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.numLeading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCharacter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        '
        'btnApply
        '
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnApply.Location = New System.Drawing.Point(201, 250)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(64, 24)
        Me.btnApply.TabIndex = 8
        Me.btnApply.Text = "应用"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.txtInputText)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(288, 238)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "输入文字"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cboFont)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Controls.Add(Me.cboSize)
        Me.GroupBox4.Controls.Add(Me.picText)
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.tblAlign)
        Me.GroupBox4.Controls.Add(Me.tblFontStyle)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 112)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(272, 72)
        Me.GroupBox4.TabIndex = 13
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "字体设置"
        '
        'cboFont
        '
        Me.cboFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFont.Location = New System.Drawing.Point(40, 16)
        Me.cboFont.Name = "cboFont"
        Me.cboFont.Size = New System.Drawing.Size(160, 20)
        Me.cboFont.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(29, 12)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "字体"
        '
        'cboSize
        '
        Me.cboSize.DisplayMember = "28"
        Me.cboSize.Items.AddRange(New Object() {"5", "6", "7", "8", "9", "9.75", "10", "11", "12", "14", "15.6", "16", "18", "20", "22", "23.8", "24", "26", "28", "36", "48", "52", "72", "156"})
        Me.cboSize.Location = New System.Drawing.Point(208, 16)
        Me.cboSize.Name = "cboSize"
        Me.cboSize.Size = New System.Drawing.Size(56, 20)
        Me.cboSize.TabIndex = 15
        Me.cboSize.Text = "10"
        '
        'picText
        '
        Me.picText.BackColor = System.Drawing.Color.Black
        Me.picText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picText.Location = New System.Drawing.Point(40, 40)
        Me.picText.Name = "picText"
        Me.picText.Size = New System.Drawing.Size(32, 24)
        Me.picText.TabIndex = 7
        Me.picText.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "颜色"
        '
        'tblAlign
        '
        Me.tblAlign.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tblAlign.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tblAlign_Left, Me.tblAlign_Center, Me.tblAlign_Right, Me.tblAlign_Full})
        Me.tblAlign.ButtonSize = New System.Drawing.Size(23, 22)
        Me.tblAlign.Divider = False
        Me.tblAlign.Dock = System.Windows.Forms.DockStyle.None
        Me.tblAlign.DropDownArrows = True
        Me.tblAlign.ImageList = Me.ImageList1
        Me.tblAlign.Location = New System.Drawing.Point(88, 40)
        Me.tblAlign.Name = "tblAlign"
        Me.tblAlign.ShowToolTips = True
        Me.tblAlign.Size = New System.Drawing.Size(96, 39)
        Me.tblAlign.TabIndex = 9
        '
        'tblAlign_Left
        '
        Me.tblAlign_Left.ImageIndex = 3
        Me.tblAlign_Left.Name = "tblAlign_Left"
        Me.tblAlign_Left.Pushed = True
        Me.tblAlign_Left.Tag = "Left"
        Me.tblAlign_Left.Text = "左"
        '
        'tblAlign_Center
        '
        Me.tblAlign_Center.ImageIndex = 1
        Me.tblAlign_Center.Name = "tblAlign_Center"
        Me.tblAlign_Center.Tag = "Center"
        Me.tblAlign_Center.Text = "右"
        '
        'tblAlign_Right
        '
        Me.tblAlign_Right.ImageIndex = 2
        Me.tblAlign_Right.Name = "tblAlign_Right"
        Me.tblAlign_Right.Tag = "Right"
        Me.tblAlign_Right.Text = "中"
        '
        'tblAlign_Full
        '
        Me.tblAlign_Full.ImageIndex = 0
        Me.tblAlign_Full.Name = "tblAlign_Full"
        Me.tblAlign_Full.Tag = "Full"
        Me.tblAlign_Full.Text = "全"
        '
        'tblFontStyle
        '
        Me.tblFontStyle.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tblFontStyle_Bold, Me.tblFontStyle_Italic, Me.tblFontStyle_Underline})
        Me.tblFontStyle.Divider = False
        Me.tblFontStyle.Dock = System.Windows.Forms.DockStyle.None
        Me.tblFontStyle.DropDownArrows = True
        Me.tblFontStyle.ImageList = Me.ImageList1
        Me.tblFontStyle.Location = New System.Drawing.Point(192, 40)
        Me.tblFontStyle.Name = "tblFontStyle"
        Me.tblFontStyle.ShowToolTips = True
        Me.tblFontStyle.Size = New System.Drawing.Size(72, 26)
        Me.tblFontStyle.TabIndex = 16
        '
        'tblFontStyle_Bold
        '
        Me.tblFontStyle_Bold.ImageIndex = 4
        Me.tblFontStyle_Bold.Name = "tblFontStyle_Bold"
        Me.tblFontStyle_Bold.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tblFontStyle_Bold.Tag = "Bold"
        '
        'tblFontStyle_Italic
        '
        Me.tblFontStyle_Italic.ImageIndex = 5
        Me.tblFontStyle_Italic.Name = "tblFontStyle_Italic"
        Me.tblFontStyle_Italic.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tblFontStyle_Italic.Tag = "Italic"
        '
        'tblFontStyle_Underline
        '
        Me.tblFontStyle_Underline.ImageIndex = 6
        Me.tblFontStyle_Underline.Name = "tblFontStyle_Underline"
        Me.tblFontStyle_Underline.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tblFontStyle_Underline.Tag = "Underline"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.numLeading)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.numCharacter)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 185)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(272, 47)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "字符间距"
        '
        'numLeading
        '
        Me.numLeading.Location = New System.Drawing.Point(200, 16)
        Me.numLeading.Name = "numLeading"
        Me.numLeading.Size = New System.Drawing.Size(64, 21)
        Me.numLeading.TabIndex = 24
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(144, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(41, 12)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "行间距"
        '
        'numCharacter
        '
        Me.numCharacter.Location = New System.Drawing.Point(72, 16)
        Me.numCharacter.Name = "numCharacter"
        Me.numCharacter.Size = New System.Drawing.Size(64, 21)
        Me.numCharacter.TabIndex = 22
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 18)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 12)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "字符间距"
        '
        'txtInputText
        '
        Me.txtInputText.Location = New System.Drawing.Point(8, 16)
        Me.txtInputText.Multiline = True
        Me.txtInputText.Name = "txtInputText"
        Me.txtInputText.Size = New System.Drawing.Size(272, 90)
        Me.txtInputText.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnCancel.Location = New System.Drawing.Point(121, 250)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "取消"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.btnOK.Location = New System.Drawing.Point(41, 250)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "确认"
        '
        'frmInputText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(296, 278)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Name = "frmInputText"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "输入"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.picText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.numLeading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCharacter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cboFont As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cboSize As System.Windows.Forms.ComboBox
    Friend WithEvents picText As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tblAlign As System.Windows.Forms.ToolBar
    Friend WithEvents tblAlign_Left As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblAlign_Center As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblAlign_Right As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblAlign_Full As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblFontStyle As System.Windows.Forms.ToolBar
    Friend WithEvents tblFontStyle_Bold As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblFontStyle_Italic As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblFontStyle_Underline As System.Windows.Forms.ToolBarButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents numLeading As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents numCharacter As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtInputText As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
End Namespace
