' A page-layout tool that places a text element where the user clicks. It keeps the page layout
' control it was built with. On mouse down it turns the screen pixel into page coordinates and
' builds a text element with placeholder text at that point. It then hands the element and the
' control to the frmInputText dialog. Only when the dialog returns OK is the element added to the
' layout's graphics container and the control redrawn; otherwise the element is discarded. The
' other ITool and ICommand members return fixed values or do nothing, so the host always sees the
' tool as enabled and checked.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Output

Namespace Print
Public Class BRAVEVAN_PrintAddTextOperator
    Implements ESRI.ArcGIS.SystemUI.ITool
    Implements ESRI.ArcGIS.SystemUI.ICommand

    ''' <summary>
    ''' The page layout control whose layout receives new text elements and is redrawn. Only the
    ''' constructors set it.
    ''' </summary>
    Private m_PrintMap As ESRI.ArcGIS.Controls.AxPageLayoutControl

    ''' <summary>
    ''' The control passed in must not be Nothing, because OnMouseDown dereferences m_PrintMap
    ''' without a check. A null control would surface only as the caught exception's message box.
    ''' </summary>
    Public Sub New(ByVal printmap As ESRI.ArcGIS.Controls.AxPageLayoutControl)
        m_PrintMap = printmap
    End Sub
    Public Sub New(ByVal printmap As ESRI.ArcGIS.Controls.AxPageLayoutControl, ByVal jzdMap As ESRI.ArcGIS.Controls.AxPageLayoutControl)
        m_PrintMap = printmap
    End Sub

    ''' <summary>
    ''' Returning True lets the host switch away from this tool at any time without any cleanup.
    ''' </summary>
    Public Function Deactivate() As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.Deactivate
        Return True
    End Function

    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick

    End Sub

    ''' <summary>
    ''' Returning False reports the right click as not handled, so the host may show its own context
    ''' menu.
    ''' </summary>
    Public Function OnContextMenu(ByVal x As Integer, ByVal y As Integer) As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.OnContextMenu

        Return False
    End Function

    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate

    End Sub

    Public Sub OnDblClick() Implements ESRI.ArcGIS.SystemUI.ITool.OnDblClick

    End Sub

    Public Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyDown

    End Sub

    Public Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyUp

    End Sub

    ''' <summary>
    ''' Each left, right or other button press runs the whole add-text sequence, because the button
    ''' and shift arguments are not examined.
    ''' </summary>
    Public Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseDown
        Try
            Dim activeView As IActiveView = CType(m_PrintMap.PageLayout, IActiveView)
            Dim pGraphicsContainer As IGraphicsContainer = CType(m_PrintMap.PageLayout, IGraphicsContainer)
            Dim tempPoint As IPoint = New PointClass
            ' ToMapPoint maps the click's pixel x, y through the display transformation into page
            ' units, so the text lands under the cursor whatever the current zoom.
            tempPoint = activeView.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y)
            Dim textElement As ITextElement = New TextElementClass()
            ' This placeholder remains as the element's text if the dialog accepts without
            ' changing it.
            textElement.Text = "<<输入>>"
            Dim pElement As IElement = CType(textElement, IElement)
            pElement.Geometry = tempPoint
            ' The dialog receives the very element object, so any text or symbol change it makes
            ' is what gets added below.
            Dim fiInputText As frmInputText = New frmInputText(textElement, m_PrintMap)
            If fiInputText.ShowDialog() = DialogResult.OK Then
                ' The element is added only on OK; on any other dialog result it is dropped and
                ' the layout is left as it was.
                pGraphicsContainer.AddElement(pElement, 0)
                ' Redraws the control so the new element appears at once instead of on the next
                ' repaint.
                m_PrintMap.Refresh()
            End If
            fiInputText.Dispose()

        Catch ex As Exception
            ' Any failure, such as a conversion or dialog error, is shown in a message box naming
            ' this method rather than being passed on to the host.
            MessageBox.Show("位于函数：OnMouseDown" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Public Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseMove

    End Sub

    Public Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseUp

    End Sub

    Public Sub Refresh(ByVal hdc As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.Refresh

    End Sub

    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get
            ' A constant True makes the host draw the tool as pressed whenever its state is
            ' queried.
            Return True
        End Get
    End Property

    Public ReadOnly Property Cursor() As Integer Implements ESRI.ArcGIS.SystemUI.ITool.Cursor
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property HelpContextID() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Message() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Message
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return ""
        End Get
    End Property


End Class

End Namespace
