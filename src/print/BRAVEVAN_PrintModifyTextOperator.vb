' Lets the user edit a text element on the print page by clicking it. OnMouseDown turns the pixel
' click into page units and works out a hit tolerance from HitPixels at the current zoom. It asks
' the layout's graphics container for the elements at that point and keeps the first one that is
' an ITextElement. That element goes to the modal frmInputText dialog. Only an OK result pushes it
' back through UpdateElement and repaints the control. The other ITool and ICommand members are
' empty or return fixed values, and everything depends on the AxPageLayoutControl passed to the
' constructor.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Controls

Namespace Print
''' <summary>
''' Page tool that opens frmInputText on the text element under the pointer. The dialog edits the
''' element in place; on OK the element is updated in the layout.
''' </summary>
Public Class BRAVEVAN_PrintModifyTextOperator
    Implements ESRI.ArcGIS.SystemUI.ITool
    Implements ESRI.ArcGIS.SystemUI.ICommand

    ''' <summary>
    ''' Search radius around the click, in pixels.
    ''' </summary>
    Private Const HitPixels As Integer = 4
    ''' <summary>
    ''' Its PageLayout supplies both the active view used for coordinate conversion and the graphics
    ''' container searched and updated in OnMouseDown. If it is Nothing, each click ends in the
    ''' error message box.
    ''' </summary>
    Private m_PrintMap As ESRI.ArcGIS.Controls.AxPageLayoutControl

    Public Sub New(ByVal printmap As ESRI.ArcGIS.Controls.AxPageLayoutControl)
        m_PrintMap = printmap
    End Sub

    Public Function Deactivate() As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.Deactivate
        ' Returning True lets the host switch away from this tool at any time.
        Return True
    End Function

    ''' <summary>
    ''' Choosing the tool needs no setup, since all work happens per mouse press.
    ''' </summary>
    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick

    End Sub

    Public Function OnContextMenu(ByVal x As Integer, ByVal y As Integer) As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.OnContextMenu
        ' Returning False leaves right-clicks unhandled by this tool.
        Return False
    End Function

    ''' <summary>
    ''' The hook is ignored because the layout control comes from the constructor.
    ''' </summary>
    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate

    End Sub

    Public Sub OnDblClick() Implements ESRI.ArcGIS.SystemUI.ITool.OnDblClick

    End Sub

    Public Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyDown

    End Sub

    Public Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyUp

    End Sub

    ''' <summary>
    ''' A click away from any text element does nothing.
    ''' </summary>
    Public Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseDown
        Try
            Dim activeView As IActiveView = CType(m_PrintMap.PageLayout, IActiveView)
            Dim pGraphicsContainer As IGraphicsContainer = CType(m_PrintMap.PageLayout, IGraphicsContainer)
            Dim pPoint As IPoint = activeView.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y)
            ' Both points use the same transformation, so their X difference is HitPixels pixels
            ' in page units. For example, if one pixel spans 0.01 page units, the tolerance is
            ' 0.04. Abs keeps it positive whatever the axis direction.
            Dim pEdge As IPoint = activeView.ScreenDisplay.DisplayTransformation.ToMapPoint(x + HitPixels, y)
            ' The tolerance is the page distance of a few pixels at the current zoom.
            Dim dTolerance As Double = Math.Abs(pEdge.X - pPoint.X)

            Dim pEnumEle As IEnumElement = pGraphicsContainer.LocateElements(pPoint, dTolerance)
            ' A Nothing result is treated like a click on empty page.
            If pEnumEle Is Nothing Then Exit Sub
            pEnumEle.Reset()
            Dim pEle As IElement = pEnumEle.Next
            ' Elements that are not text are skipped. After the loop pEle is either the first text
            ' element in the order the container returned or Nothing when none was found.
            While pEle Is Nothing = False
                If TypeOf pEle Is ITextElement Then Exit While
                pEle = pEnumEle.Next
            End While
            If pEle Is Nothing Then Exit Sub

            Dim textElement As ITextElement = CType(pEle, ITextElement)
            Dim fiInputText As frmInputText = New frmInputText(textElement, m_PrintMap)
            ' ShowDialog blocks until the dialog closes, so the update below runs only after
            ' editing ends.
            If fiInputText.ShowDialog() = DialogResult.OK Then
                ' UpdateElement tells the container the element changed so it is redrawn with its
                ' new content. Refresh then repaints the control.
                pGraphicsContainer.UpdateElement(pEle)
                m_PrintMap.Refresh()
            End If
        Catch ex As Exception
            ' Any failure, including a missing control or layout, is shown to the user with the
            ' exception text instead of escaping the mouse event.
            MessageBox.Show("位于函数：OnMouseDown" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Public Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseMove

    End Sub

    Public Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseUp

    End Sub

    Public Sub Refresh(ByVal hdc As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.Refresh

    End Sub

    ''' <summary>
    ''' Bitmap and Cursor return 0 and the text properties return empty strings, so the tool
    ''' supplies no icon, caption, tooltip or cursor handle of its own.
    ''' </summary>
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
            ' Checked and Enabled are fixed at True, whatever the tool's state.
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
