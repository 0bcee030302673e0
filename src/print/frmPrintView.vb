' A form that hosts a page layout control for previewing and printing a map. The constructor
' stores the map. Load builds a BRAVEVAN_PrintMgr over that map and the layout control and calls
' PrintView. The toolbar handler then either sets the control's current tool to a text add or
' modify operator, or passes Print, PrintSetup and ExportJPG to that same manager.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports MapCore
Imports System.Windows.Forms

Namespace Print
Public Class FrmPrintView
    Dim map As BRAVEVAN_Map
    Dim FeatureRed As IFeatureLayer
    Dim m_PrintMgr As BRAVEVAN_PrintMgr

    Private pName1 As String, pName2 As String, pName3 As String, pName4 As String, pYear As String
    Public TufuId As String
    Private txtadd As String
    Private Zhenbie As String

    ''' <summary>
    ''' Only stores the map; nothing is shown until Load creates the print manager.
    ''' </summary>
    Public Sub New(ByVal _map As BRAVEVAN_Map)
        '------------------------------------------------------------------------------
        ' 方法名称：初始化一个FrmPrintView实例
        ' 功能说明：实现FrmPrintView的构造
        '------------------------------------------------------------------------------
        InitializeComponent()
        map = _map
    End Sub
    Private Sub FrmPrintView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '------------------------------------------------------------------------------
        ' 方法名称：FrmPrintView_Load
        ' 功能说明：初始化窗体控件，视图加载，体现窗体模态实现
        ' 输入参数：sender 类型Object
        '           e      类型System.EventArgs
        '
        ' 返 回 值：无
        '------------------------------------------------------------------------------

        m_PrintMgr = New BRAVEVAN_PrintMgr(map, AxPageLayoutControl1)
        ' Load is the only place m_PrintMgr is assigned, so the toolbar's manager cases depend on
        ' the form having loaded.
        m_PrintMgr.PrintView()
    End Sub

    Private Sub tblCustom_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tblCustom.ButtonClick
        '------------------------------------------------------------------------------
        ' 方法名称：tblCustom_ButtonClick
        ' 功能说明：定义工具条单击事件，通过tag的属性来确定工具，调用对应的工具功能
        ' 输入参数：sender 类型object
        '           e      类型System.Windows.Forms.ToolBarButtonClickEventArgs
        '
        '
        ' 返 回 值：无
        '------------------------------------------------------------------------------
        Try
            Dim cmd As String
            ' The button's Tag picks the action. A button without a Tag makes ToString throw,
            ' which the Catch reports. A tag that matches no Case does nothing.
            cmd = e.Button.Tag.ToString()
            Select Case cmd
                Case "AddText"
                    ' Each click builds a new operator bound to the layout control, replacing
                    ' whatever tool was current.
                    AxPageLayoutControl1.CurrentTool = New BRAVEVAN_PrintAddTextOperator(AxPageLayoutControl1)
                Case "ModifyText"
                    AxPageLayoutControl1.CurrentTool = New BRAVEVAN_PrintModifyTextOperator(AxPageLayoutControl1)
                Case "Print"
                    m_PrintMgr.Print()
                Case "PrintSetup"
                    m_PrintMgr.PrintSetup()
                Case "ExportJPG"
                    m_PrintMgr.ExportToJPG()

            End Select
        Catch ex As Exception
            ' Errors from any case, including the print manager calls, are shown in a message box
            ' instead of propagating to the caller.
            System.Windows.Forms.MessageBox.Show("位于函数：tblCustom_ButtonClick" & vbCrLf & ex.Message, "打印", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

End Class
End Namespace
