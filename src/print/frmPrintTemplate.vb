' A dialog that lets the user preview and pick a print page-layout template from .mxt files. On
' load it clears the preview and fills two lists from the General and Custom folders under the
' application's Templates folder, creating those folders when absent. Picking a list item,
' browsing, or typing a path and pressing Enter opens the file into one shared map document and
' shows its layout in the PageTemplate preview. OK copies the preview's layout into
' SelectedTemplate, which callers read together with MapDocument after the dialog closes. The user
' can also copy a file into either folder or delete the selected template of the current tab.
Imports ESRI.ArcGIS.Carto
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime

Namespace Print
Public Class frmPrintTemplate
#Region "私有变量声明"
    ''' <summary>
    ''' One map document reused for every file: OpenDocument creates it on first use and then
    ''' reopens it with each new path, so MapDocument reflects the last file opened.
    ''' </summary>
    Private m_pMapDocument As IMapDocument
    ''' <summary>
    ''' Stays Nothing on a new instance until OK is clicked, so Cancel leaves SelectedTemplate
    ''' empty.
    ''' </summary>
    Private m_SelectedTemplate As IPageLayout
    Private m_BrowseFilename As String
#End Region
#Region "窗体主体"
    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    Public ReadOnly Property SelectedTemplate() As IPageLayout
        Get
            Return m_SelectedTemplate
        End Get
    End Property

    Public ReadOnly Property MapDocument() As IMapDocument
        Get
            Return m_pMapDocument
        End Get
    End Property

    ''' <summary>
    ''' The layout is read into m_SelectedTemplate before the preview control is disposed; reversing
    ''' the two steps would read from a disposed control.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        m_SelectedTemplate = PageTemplate.PageLayout
        Me.PageTemplate.Dispose()
    End Sub

    ''' <summary>
    ''' Cancel only disposes the preview and leaves m_SelectedTemplate untouched.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.PageTemplate.Dispose()
    End Sub

#End Region

#Region "预定义模板"

#Region "模板选择"
    Private Sub lstGeneral_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstGeneral.SelectedIndexChanged
        SelectTemplate()
    End Sub

    Private Sub lstCustom_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCustom.SelectedIndexChanged
        SelectTemplate()
    End Sub

    ''' <summary>
    ''' Builds the full path from the active tab's folder plus the selected file name. It silently
    ''' does nothing when that file is missing, so an entry removed outside the dialog raises no
    ''' error.
    ''' </summary>
    Private Sub SelectTemplate()
        Try
            Dim strFile As String
            If TabControl1.SelectedIndex = 0 Then
                ' The Custom list also routes here while this tab is active; with the General set
                ' empty nothing is selected and nothing is previewed.
                If lstGeneral.SelectedItem Is Nothing Then Exit Sub
                strFile = Application.StartupPath & "\Templates\General\" & lstGeneral.SelectedItem.ToString
                If Not IO.File.Exists(strFile) Then Exit Sub
                OpenDocument(strFile)
            ElseIf TabControl1.SelectedIndex = 1 Then
                strFile = Application.StartupPath & "\Templates\Custom\" & lstCustom.SelectedItem.ToString
                If Not IO.File.Exists(strFile) Then Exit Sub
                OpenDocument(strFile)
            End If
        Catch ex As Exception
            MessageBox.Show("位于函数：SelectTemplate" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Lets callers pick a General template by bare file name, e.g. "a.mxt" becomes
    ''' StartupPath\Templates\General\a.mxt. It acts only while the first tab is selected; on any
    ''' other tab the call does nothing.
    ''' </summary>
    Public Sub SelectTemplate(ByVal strFile As String)
        Try
            Dim sFilePath As String
            If TabControl1.SelectedIndex = 0 Then
                sFilePath = Application.StartupPath & "\Templates\General\" & strFile
                If Not IO.File.Exists(sFilePath) Then Exit Sub
                OpenDocument(sFilePath)
            End If
        Catch ex As Exception
            MessageBox.Show("位于函数：SelectTemplate" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

#Region "打开定义文档"
    ''' <summary>
    ''' Returns True once the layout is in the preview and False after showing the error. The
    ''' opening always passes an empty password string.
    ''' </summary>
    Public Function OpenDocument(ByVal sFilePath As String) As Boolean
        Try
            If m_pMapDocument Is Nothing Then
                m_pMapDocument = New MapDocumentClass
            End If

            m_pMapDocument.Open(sFilePath, "")

            ' The preview shows the layout of whichever file the shared document opened last.
            PageTemplate.PageLayout = m_pMapDocument.PageLayout
            Return True
        Catch ex As Exception
            MessageBox.Show("位于函数：OpenDocumnet" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function
#End Region

#End Region

#Region "窗体载入"
    Private Sub frmPrintTemplate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        PageTemplate.Text = "打印模板预览"
        ' The preview caption is set first; GetTemplate then fills the lists, which in turn
        ' triggers the first preview.
        GetTemplate()
    End Sub

    Private Sub GetTemplate()
        Try

            ' Clearing the preview first means it shows an empty page when neither folder holds
            ' any template.
            CType(PageTemplate.PageLayout, IPageLayout2).ClearContent()
            ' Each refresh selects index 0 of a non-empty list, which fires SelectedIndexChanged
            ' and so SelectTemplate. With the first tab active, the Custom refresh also routes to
            ' the General selection, so the first General template is what ends up previewed.
            RefreshGeneralList()
            RefreshCustomList()
        Catch ex As Exception
            MessageBox.Show("位于函数：GetTemplate" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub RefreshGeneralList()
        Try
            ' Creating the folders on first run keeps GetFiles from throwing on a missing
            ' directory.
            Dim strFile As String = Application.StartupPath & "\Templates\"
            If Not Directory.Exists(strFile) Then
                Directory.CreateDirectory(strFile)
            End If

            strFile = Application.StartupPath & "\Templates\General\"
            If Not Directory.Exists(strFile) Then
                Directory.CreateDirectory(strFile)
            End If

            ' Only .mxt files are matched. The lists hold bare file names, and the folder is
            ' prefixed again whenever a file is opened or deleted.
            Dim strFiles() As String = Directory.GetFiles(strFile, "*.mxt")
            lstGeneral.Items.Clear()

            For i As Integer = 0 To strFiles.Length - 1
                lstGeneral.Items.Add(Path.GetFileName(strFiles(i)))
            Next
            ' Setting the selection here is what triggers a preview after every refresh.
            If lstGeneral.Items.Count > 0 Then lstGeneral.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("位于函数：RefreshGeneralList" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub RefreshCustomList()
        Try
            ' CreateDirectory also creates the Templates parent if it is still missing.
            Dim strFile As String = Application.StartupPath & "\Templates\Custom\"
            If Not Directory.Exists(strFile) Then
                Directory.CreateDirectory(strFile)
            End If

            Dim strFiles() As String = Directory.GetFiles(strFile, "*.mxt")
            lstCustom.Items.Clear()

            For i As Integer = 0 To strFiles.Length - 1
                lstCustom.Items.Add(Path.GetFileName(strFiles(i)))
            Next
            If lstCustom.Items.Count > 0 Then lstCustom.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("位于函数：RefreshCustomList" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

#Region "浏览"
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            ' The browsed path stays in the text box, where btnAddToTemplate later reads it as the
            ' copy source.
            txtFileName.Text = OpenFileDialog1.FileName
            OpenDocument(txtFileName.Text)
        Catch ex As Exception
            MessageBox.Show("位于函数：btnBrowse_click" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub txtFileName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFileName.KeyDown
        Try
            ' Only Enter on a path that exists opens the file; every other key or a missing path
            ' is ignored.
            If e.KeyCode <> Windows.Forms.Keys.Enter Then Exit Sub
            If Not File.Exists(txtFileName.Text) Then Exit Sub

            OpenDocument(txtFileName.Text)
        Catch ex As Exception
            MessageBox.Show("位于函数：txtFileName_Keydown" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
#End Region

#Region "添加到模板集"
    ''' <summary>
    ''' Copies the file named in the text box into the folder chosen by the radio buttons, keeping
    ''' its file name. For example, C:\x\map.mxt with General checked goes to
    ''' StartupPath\Templates\General\map.mxt.
    ''' </summary>
    Private Sub btnAddToTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToTemplate.Click
        Try
            Dim sTargetPath As String

            '确认类型文件存在
            If Not File.Exists(txtFileName.Text) Then Exit Sub

            If rdoGeneral.Checked Then
                sTargetPath = Application.StartupPath & "\Templates\General\" & Path.GetFileName(txtFileName.Text)
                If Not File.Exists(sTargetPath) Then
                    File.Copy(txtFileName.Text, sTargetPath)
                Else
                    If MessageBox.Show("目标文件已经存在，是否替换？", "添加到普通模板集中", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                        ' The old file is deleted first because File.Copy without overwrite throws
                        ' when the target exists. Answering No leaves both folders unchanged and
                        ' shows no success message. A file that already is the target is kept as it is.
                        If String.Compare(Path.GetFullPath(txtFileName.Text), Path.GetFullPath(sTargetPath), True) <> 0 Then
                            File.Delete(sTargetPath)
                            File.Copy(txtFileName.Text, sTargetPath)
                        End If
                    Else
                        Exit Sub
                    End If
                End If
                ' Rebuilding the list resets the selection to its first item, so that template is
                ' previewed rather than the one just added.
                RefreshGeneralList()
            ElseIf rdoCustom.Checked Then
                sTargetPath = Application.StartupPath & "\Templates\Custom\" & Path.GetFileName(txtFileName.Text)
                If Not File.Exists(sTargetPath) Then
                    File.Copy(txtFileName.Text, sTargetPath)
                Else
                    If MessageBox.Show("目标文件已经存在，是否替换？", "添加到自定义模板集中", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                        If String.Compare(Path.GetFullPath(txtFileName.Text), Path.GetFullPath(sTargetPath), True) <> 0 Then
                            File.Delete(sTargetPath)
                            File.Copy(txtFileName.Text, sTargetPath)
                        End If
                    Else
                        Exit Sub
                    End If
                End If
                RefreshCustomList()
            End If
            ' Reached after a fresh copy or a confirmed replacement, including the case where the
            ' source already was the target.
            MessageBox.Show("打印模板添加成功！", "添加到模板集中", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("位于函数：btnAddToTemplate_Click" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Deletes the selected template of the active tab after the user confirms with Yes.
    ''' </summary>
    Private Sub 删除模板ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles 删除模板ToolStripMenuItem.Click
        Try
            If TabControl1.SelectedIndex = 0 Then
                If MessageBox.Show("确认删除打印模板？" & vbCrLf & lstGeneral.SelectedItem.ToString, "删除打印模板", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> Windows.Forms.DialogResult.Yes Then Exit Sub
                ' Opens default.mxt into the shared document and preview first, so the document no
                ' longer has the file about to be deleted as its open file.
                OpenDocument(Application.StartupPath & "\Templates\default.mxt")
                System.IO.File.Delete(Application.StartupPath & "\Templates\General\" & lstGeneral.SelectedItem.ToString)
                ' After the rebuild the first remaining template is selected and previewed. If the
                ' list is now empty, the default.mxt layout stays in the preview.
                RefreshGeneralList()
            ElseIf TabControl1.SelectedIndex = 1 Then
                If MessageBox.Show("确认删除打印模板？" & vbCrLf & lstCustom.SelectedItem.ToString, "删除打印模板", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> Windows.Forms.DialogResult.Yes Then Exit Sub
                OpenDocument(Application.StartupPath & "\Templates\default.mxt")
                System.IO.File.Delete(Application.StartupPath & "\Templates\Custom\" & lstCustom.SelectedItem.ToString)
                ' Same order as the General branch: switch to default.mxt, delete the file, then
                ' rebuild and reselect the Custom list.
                RefreshCustomList()
            End If
        Catch ex As Exception
            MessageBox.Show("位于函数：DelPrintTemplate_Click" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
End Namespace
