' Stand-in for the GIS engine (ESRI.ArcGIS.Controls): the page layout control, a plain WinForms
' control (no ActiveX host) that shows a page layout, passes mouse and key events to its current
' tool and prints the page through System.Drawing.Printing. Written from the callers.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.Controls

    Public Class AxPageLayoutControl
        Inherits Control
        Implements ISupportInitialize

        Private m_Layout As PageLayout
        Private m_Printer As IPrinter = New SystemPrinter
        Private m_Tool As ITool
        Private m_OcxState As AxHost.State

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = Color.FromArgb(255, 160, 160, 160)
            PageLayout = New PageLayout
        End Sub

        ''' <summary>Kept as given; the designer passes Nothing when the form has no saved state.</summary>
        Public Property OcxState() As AxHost.State
            Get
                Return m_OcxState
            End Get
            Set(ByVal value As AxHost.State)
                m_OcxState = value
            End Set
        End Property

        ''' <summary>
        ''' Both methods are empty, so nothing is deferred between BeginInit and EndInit, whereas
        ''' the ActiveX-hosted control gets its initialization through AxHost's implementation of
        ''' this interface.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>The layout shown; a new one is shown whole.</summary>
        Public Property PageLayout() As IPageLayout
            Get
                Return m_Layout
            End Get
            Set(ByVal value As IPageLayout)
                Dim pl As PageLayout = TryCast(value, PageLayout)
                If pl Is Nothing Then Throw New ArgumentException("PageLayout: a page layout is expected")
                If m_Layout IsNot Nothing Then
                    RemoveHandler m_Layout.ViewChanged, AddressOf LayoutViewChanged
                    If m_Layout.Host Is Me Then m_Layout.Host = Nothing
                End If
                m_Layout = pl
                m_Layout.Host = Me
                m_Layout.PageObject.PrinterPaperSize = AddressOf PrinterPaperInches
                AddHandler m_Layout.ViewChanged, AddressOf LayoutViewChanged
                UpdateFrame()
                m_Layout.FitToFrame()
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property Page() As IPage
            Get
                Return m_Layout.Page
            End Get
        End Property

        Public ReadOnly Property ActiveView() As IActiveView
            Get
                Return m_Layout
            End Get
        End Property

        Public ReadOnly Property GraphicsContainer() As IGraphicsContainer
            Get
                Return m_Layout
            End Get
        End Property

        Public Property Printer() As IPrinter
            Get
                Return m_Printer
            End Get
            Set(ByVal value As IPrinter)
                m_Printer = value
                If m_Layout IsNot Nothing Then m_Layout.PageChanged()
            End Set
        End Property

        ''' <summary>The tool that receives mouse and key events; the previous tool is deactivated.</summary>
        Public Property CurrentTool() As ITool
            Get
                Return m_Tool
            End Get
            Set(ByVal value As ITool)
                If m_Tool IsNot Nothing AndAlso m_Tool IsNot value Then m_Tool.Deactivate()
                m_Tool = value
            End Set
        End Property

        Public Function CheckMxFile(ByVal fileName As String) As Boolean
            Return MxFile.Check(fileName)
        End Function

        Public Sub ZoomToWholePage()
            UpdateFrame()
            m_Layout.ZoomToWhole()
            Invalidate()
        End Sub

        Public Overrides Sub Refresh()
            Invalidate()
            MyBase.Refresh()
        End Sub

        Private Function PrinterPaperInches() As SizeF
            If m_Printer Is Nothing OrElse m_Printer.Paper Is Nothing Then Return SizeF.Empty
            Dim w As Double, h As Double
            m_Printer.Paper.QueryPaperSize(w, h)
            Return New SizeF(CSng(w), CSng(h))
        End Function

        Private Sub LayoutViewChanged(ByVal sender As Object, ByVal e As EventArgs)
            Invalidate()
        End Sub

        Private Sub UpdateFrame()
            Dim r As tagRECT
            r.right = Math.Max(1, ClientSize.Width)
            r.bottom = Math.Max(1, ClientSize.Height)
            m_Layout.Transformation.DeviceFrame = r
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If m_Layout Is Nothing Then Exit Sub
            UpdateFrame()
            m_Layout.FitToFrame()
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If m_Layout Is Nothing Then Exit Sub
            ' Drawn whole off screen first: partial repaints clipped by the system leave seams in filled areas.
            Using bmp As New Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height)), g As Graphics = Graphics.FromImage(bmp)
                m_Layout.Render(g, m_Layout.Transformation, True, ClientRectangle)
                e.Graphics.DrawImageUnscaled(bmp, 0, 0)
            End Using
        End Sub

        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        End Sub

        Private Shared Function ButtonCode(ByVal b As MouseButtons) As Integer
            Dim code As Integer = 0
            If (b And MouseButtons.Left) <> 0 Then code = code Or 1
            If (b And MouseButtons.Right) <> 0 Then code = code Or 2
            If (b And MouseButtons.Middle) <> 0 Then code = code Or 4
            Return code
        End Function

        Private Shared Function ShiftCode() As Integer
            Dim code As Integer = 0
            If (Control.ModifierKeys And Keys.Shift) <> 0 Then code = code Or 1
            If (Control.ModifierKeys And Keys.Control) <> 0 Then code = code Or 2
            If (Control.ModifierKeys And Keys.Alt) <> 0 Then code = code Or 4
            Return code
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            If m_Tool Is Nothing Then Exit Sub
            m_Tool.OnMouseDown(ButtonCode(e.Button), ShiftCode(), e.X, e.Y)
            If e.Button = MouseButtons.Right Then m_Tool.OnContextMenu(e.X, e.Y)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If m_Tool IsNot Nothing Then m_Tool.OnMouseMove(ButtonCode(e.Button), ShiftCode(), e.X, e.Y)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If m_Tool IsNot Nothing Then m_Tool.OnMouseUp(ButtonCode(e.Button), ShiftCode(), e.X, e.Y)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            If m_Tool IsNot Nothing Then m_Tool.OnDblClick()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If m_Tool IsNot Nothing Then m_Tool.OnKeyDown(e.KeyValue, ShiftCode())
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If m_Tool IsNot Nothing Then m_Tool.OnKeyUp(e.KeyValue, ShiftCode())
        End Sub

        ''' <summary>
        ''' Prints the page on the printer's queue (Printer.Paper.PrinterName). Crop mapping prints
        ''' the page at its real size from the paper's top-left corner; scale mapping fits it to
        ''' the paper. The page is one sheet, so the page range and overlap change nothing.
        ''' </summary>
        Public Sub PrintPageLayout(Optional ByVal startPage As Short = 1, Optional ByVal endPage As Short = 0, Optional ByVal pageOverlap As Double = 0)
            If m_Printer Is Nothing Then Throw New InvalidOperationException("No printer")
            Dim paper As IPaper = m_Printer.Paper
            Using doc As New PrintDocument
                doc.PrinterSettings.PrinterName = paper.PrinterName
                If Not doc.PrinterSettings.IsValid Then Throw New InvalidPrinterException(doc.PrinterSettings)
                doc.DocumentName = "PageLayout"
                doc.DefaultPageSettings.Landscape = (paper.Orientation = 2)
                Dim p As Output.Paper = TryCast(paper, Output.Paper)
                If p IsNot Nothing Then
                    Dim ps As PaperSize = p.MatchPaperSize()
                    If ps IsNot Nothing Then doc.DefaultPageSettings.PaperSize = ps
                End If
                AddHandler doc.PrintPage, AddressOf PrintOnePage
                doc.Print()
            End Using
        End Sub

        Private Sub PrintOnePage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            Dim g As Graphics = e.Graphics
            ' Drawn in points: fonts and lines then come out at their size on every print surface.
            g.PageUnit = GraphicsUnit.Point
            Dim ipu As Double = UnitConvert.InchesPerUnit(m_Layout.Page.Units)
            Dim t As New DisplayTransformation
            t.Resolution = 72
            t.UnitsPerInch = 1 / ipu
            Dim bounds As New RectangleF(e.PageBounds.X * 0.72F, e.PageBounds.Y * 0.72F, e.PageBounds.Width * 0.72F, e.PageBounds.Height * 0.72F)
            If m_Layout.Page.PageToPrinterMapping = esriPageToPrinterMapping.esriPageMappingScale Then
                t.Fit(m_Layout.FullExtent, bounds)
            Else
                Dim w As Double, h As Double
                m_Layout.Page.QuerySize(w, h)
                ' One page unit is 72 * ipu points; the page's top-left is the paper's.
                t.Scale = 72 * ipu
                t.OriginX = 0
                t.OriginY = h
            End If
            m_Layout.Render(g, t, False, bounds)
            e.HasMorePages = False
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_Layout IsNot Nothing Then
                RemoveHandler m_Layout.ViewChanged, AddressOf LayoutViewChanged
                If m_Layout.Host Is Me Then m_Layout.Host = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
