Namespace Print
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPrintView
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents AxToolbarControl1 As ESRI.ArcGIS.ToolbarControl.AxToolbarControl
    Friend WithEvents tblMapNavigation As ESRI.ArcGIS.ToolbarControl.AxToolbarControl
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tblCustom As System.Windows.Forms.ToolBar
    Friend WithEvents tblCustom_AddText As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblCustom_ModifyText As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblCustom_Print As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblCustom_PrintSetup As System.Windows.Forms.ToolBarButton
    Friend WithEvents tblCustom_ExportToJPG As System.Windows.Forms.ToolBarButton
    Friend WithEvents AxPageLayoutControl1 As ESRI.ArcGIS.Controls.AxPageLayoutControl

    'Windows 窗体设计器所必需的
    Private WithEvents splitter1 As System.Windows.Forms.Splitter
    Private WithEvents splitter2 As System.Windows.Forms.Splitter
    Private WithEvents splitter3 As System.Windows.Forms.Splitter
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPrintView))
        Me.AxToolbarControl1 = New ESRI.ArcGIS.ToolbarControl.AxToolbarControl
        Me.tblMapNavigation = New ESRI.ArcGIS.ToolbarControl.AxToolbarControl
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.tblCustom = New System.Windows.Forms.ToolBar
        Me.tblCustom_AddText = New System.Windows.Forms.ToolBarButton
        Me.tblCustom_ModifyText = New System.Windows.Forms.ToolBarButton
        Me.tblCustom_Print = New System.Windows.Forms.ToolBarButton
        Me.tblCustom_PrintSetup = New System.Windows.Forms.ToolBarButton
        Me.tblCustom_ExportToJPG = New System.Windows.Forms.ToolBarButton
        Me.AxPageLayoutControl1 = New ESRI.ArcGIS.Controls.AxPageLayoutControl
        Me.splitter1 = New System.Windows.Forms.Splitter
        Me.splitter2 = New System.Windows.Forms.Splitter
        Me.splitter3 = New System.Windows.Forms.Splitter
        CType(Me.AxToolbarControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tblMapNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxPageLayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AxToolbarControl1
        '
        Me.AxToolbarControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.AxToolbarControl1.Location = New System.Drawing.Point(0, 31)
        Me.AxToolbarControl1.Name = "AxToolbarControl1"
        Me.AxToolbarControl1.OcxState = CType(resources.GetObject("AxToolbarControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxToolbarControl1.Size = New System.Drawing.Size(632, 28)
        Me.AxToolbarControl1.TabIndex = 2
        '
        'tblMapNavigation
        '
        Me.tblMapNavigation.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblMapNavigation.Location = New System.Drawing.Point(0, 0)
        Me.tblMapNavigation.Name = "tblMapNavigation"
        Me.tblMapNavigation.OcxState = CType(resources.GetObject("tblMapNavigation.OcxState"), System.Windows.Forms.AxHost.State)
        Me.tblMapNavigation.Size = New System.Drawing.Size(632, 28)
        Me.tblMapNavigation.TabIndex = 4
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
        '
        'tblCustom
        '
        Me.tblCustom.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tblCustom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tblCustom.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tblCustom_AddText, Me.tblCustom_ModifyText, Me.tblCustom_Print, Me.tblCustom_PrintSetup, Me.tblCustom_ExportToJPG})
        Me.tblCustom.Divider = False
        Me.tblCustom.DropDownArrows = True
        Me.tblCustom.ImageList = Me.ImageList1
        Me.tblCustom.Location = New System.Drawing.Point(0, 62)
        Me.tblCustom.Name = "tblCustom"
        Me.tblCustom.ShowToolTips = True
        Me.tblCustom.Size = New System.Drawing.Size(632, 28)
        Me.tblCustom.TabIndex = 6
        '
        'tblCustom_AddText
        '
        Me.tblCustom_AddText.ImageIndex = 0
        Me.tblCustom_AddText.Name = "tblCustom_AddText"
        Me.tblCustom_AddText.Tag = "AddText"
        Me.tblCustom_AddText.ToolTipText = "添加文字"
        '
        'tblCustom_ModifyText
        '
        Me.tblCustom_ModifyText.ImageIndex = 1
        Me.tblCustom_ModifyText.Name = "tblCustom_ModifyText"
        Me.tblCustom_ModifyText.Tag = "ModifyText"
        Me.tblCustom_ModifyText.ToolTipText = "修改文字"
        '
        'tblCustom_Print
        '
        Me.tblCustom_Print.ImageIndex = 2
        Me.tblCustom_Print.Name = "tblCustom_Print"
        Me.tblCustom_Print.Tag = "Print"
        Me.tblCustom_Print.ToolTipText = "打印"
        '
        'tblCustom_PrintSetup
        '
        Me.tblCustom_PrintSetup.ImageIndex = 3
        Me.tblCustom_PrintSetup.Name = "tblCustom_PrintSetup"
        Me.tblCustom_PrintSetup.Tag = "PrintSetup"
        Me.tblCustom_PrintSetup.ToolTipText = "打印设置"
        '
        'tblCustom_ExportToJPG
        '
        Me.tblCustom_ExportToJPG.ImageIndex = 4
        Me.tblCustom_ExportToJPG.Name = "tblCustom_ExportToJPG"
        Me.tblCustom_ExportToJPG.Tag = "ExportJPG"
        Me.tblCustom_ExportToJPG.ToolTipText = "输出图片"
        '
        'AxPageLayoutControl1
        '
        Me.AxPageLayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AxPageLayoutControl1.Location = New System.Drawing.Point(0, 93)
        Me.AxPageLayoutControl1.Name = "AxPageLayoutControl1"
        Me.AxPageLayoutControl1.OcxState = CType(resources.GetObject("AxPageLayoutControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxPageLayoutControl1.Size = New System.Drawing.Size(632, 488)
        Me.AxPageLayoutControl1.TabIndex = 8
        '
        'splitter1
        '
        Me.splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter1.Location = New System.Drawing.Point(0, 59)
        Me.splitter1.Name = "splitter1"
        Me.splitter1.Size = New System.Drawing.Size(632, 3)
        Me.splitter1.TabIndex = 9
        Me.splitter1.TabStop = False
        '
        'splitter2
        '
        Me.splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter2.Location = New System.Drawing.Point(0, 28)
        Me.splitter2.Name = "splitter2"
        Me.splitter2.Size = New System.Drawing.Size(632, 3)
        Me.splitter2.TabIndex = 10
        Me.splitter2.TabStop = False
        '
        'splitter3
        '
        Me.splitter3.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter3.Location = New System.Drawing.Point(0, 90)
        Me.splitter3.Name = "splitter3"
        Me.splitter3.Size = New System.Drawing.Size(632, 3)
        Me.splitter3.TabIndex = 11
        Me.splitter3.TabStop = False
        '
        'FrmPrintView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(632, 581)
        Me.Controls.Add(Me.AxPageLayoutControl1)
        Me.Controls.Add(Me.splitter3)
        Me.Controls.Add(Me.tblCustom)
        Me.Controls.Add(Me.splitter1)
        Me.Controls.Add(Me.AxToolbarControl1)
        Me.Controls.Add(Me.splitter2)
        Me.Controls.Add(Me.tblMapNavigation)
        Me.Name = "FrmPrintView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "打印视图"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.AxToolbarControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tblMapNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxPageLayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
