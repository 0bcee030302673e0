' Stand-in for the GIS engine (ESRI.ArcGIS.Carto, part 3): the page, the page layout (the active
' view of the layout control) and map documents stored in this stand-in's own template format.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    ''' <summary>Order as in the page size combo of the print setup form, whose index is the FormID.</summary>
    Public Enum esriPageFormID
        esriPageFormLetter = 0
        esriPageFormLegal = 1
        esriPageFormTabloid = 2
        esriPageFormC = 3
        esriPageFormD = 4
        esriPageFormE = 5
        esriPageFormA5 = 6
        esriPageFormA4 = 7
        esriPageFormA3 = 8
        esriPageFormA2 = 9
        esriPageFormA1 = 10
        esriPageFormA0 = 11
        esriPageFormCUSTOM = 12
        esriPageFormSameAsPrinter = 13
    End Enum

    Public Enum esriPageToPrinterMapping
        esriPageMappingCrop = 0
        esriPageMappingScale = 1
        esriPageMappingTile = 2
    End Enum

    Public Interface IPage
        Property Orientation() As Short
        Property FormID() As esriPageFormID
        Property Units() As esriUnits
        Property PageToPrinterMapping() As esriPageToPrinterMapping
        Sub PutCustomSize(ByVal Width As Double, ByVal Height As Double)
        Sub QuerySize(ByRef Width As Double, ByRef Height As Double)
    End Interface

    ''' <summary>
    ''' The page: a form (standard size, custom size or the printer's paper), orientation 1 portrait
    ''' / 2 landscape (the shorter side is the width in portrait), and units. Changing the units
    ''' converts the layout's element positions so they stay where they are on paper.
    ''' </summary>
    Public Class Page
        Implements IPage

        Private m_Orientation As Short = 1
        Private m_FormID As esriPageFormID = esriPageFormID.esriPageFormA4
        Private m_Units As esriUnits = esriUnits.esriCentimeters
        Private m_Mapping As esriPageToPrinterMapping = esriPageToPrinterMapping.esriPageMappingCrop
        Private m_CustomW As Double = 8.5
        Private m_CustomH As Double = 11
        Friend Owner As PageLayout
        ''' <summary>Paper size of the printer in inches (portrait), for esriPageFormSameAsPrinter.</summary>
        Friend PrinterPaperSize As Func(Of SizeF)

        Friend Shared Function FormSizeInches(ByVal id As esriPageFormID) As SizeF
            Select Case id
                Case esriPageFormID.esriPageFormLetter : Return New SizeF(8.5F, 11)
                Case esriPageFormID.esriPageFormLegal : Return New SizeF(8.5F, 14)
                Case esriPageFormID.esriPageFormTabloid : Return New SizeF(11, 17)
                Case esriPageFormID.esriPageFormC : Return New SizeF(17, 22)
                Case esriPageFormID.esriPageFormD : Return New SizeF(22, 34)
                Case esriPageFormID.esriPageFormE : Return New SizeF(34, 44)
                Case esriPageFormID.esriPageFormA5 : Return MM(148, 210)
                Case esriPageFormID.esriPageFormA4 : Return MM(210, 297)
                Case esriPageFormID.esriPageFormA3 : Return MM(297, 420)
                Case esriPageFormID.esriPageFormA2 : Return MM(420, 594)
                Case esriPageFormID.esriPageFormA1 : Return MM(594, 841)
                Case esriPageFormID.esriPageFormA0 : Return MM(841, 1189)
                Case Else : Return SizeF.Empty
            End Select
        End Function

        Private Shared Function MM(ByVal w As Single, ByVal h As Single) As SizeF
            Return New SizeF(w / 25.4F, h / 25.4F)
        End Function

        Public Property Orientation() As Short Implements IPage.Orientation
            Get
                Return m_Orientation
            End Get
            Set(ByVal value As Short)
                If value <> 1 AndAlso value <> 2 Then Throw New ArgumentOutOfRangeException("Orientation", "1 portrait or 2 landscape")
                m_Orientation = value
                Changed()
            End Set
        End Property

        Public Property FormID() As esriPageFormID Implements IPage.FormID
            Get
                Return m_FormID
            End Get
            Set(ByVal value As esriPageFormID)
                If value < esriPageFormID.esriPageFormLetter OrElse value > esriPageFormID.esriPageFormSameAsPrinter Then Throw New ArgumentOutOfRangeException("FormID")
                m_FormID = value
                Changed()
            End Set
        End Property

        Public Property Units() As esriUnits Implements IPage.Units
            Get
                Return m_Units
            End Get
            Set(ByVal value As esriUnits)
                If value = m_Units Then Exit Property
                Dim f As Double = UnitConvert.InchesPerUnit(m_Units) / UnitConvert.InchesPerUnit(value)
                m_Units = value
                If Owner IsNot Nothing Then Owner.UnitsChanged(f)
            End Set
        End Property

        Public Property PageToPrinterMapping() As esriPageToPrinterMapping Implements IPage.PageToPrinterMapping
            Get
                Return m_Mapping
            End Get
            Set(ByVal value As esriPageToPrinterMapping)
                m_Mapping = value
            End Set
        End Property

        ''' <summary>Size in page units; the form becomes CUSTOM.</summary>
        Public Sub PutCustomSize(ByVal Width As Double, ByVal Height As Double) Implements IPage.PutCustomSize
            If Width <= 0 OrElse Height <= 0 Then Throw New ArgumentOutOfRangeException("Width/Height", "page size must be positive")
            Dim ipu As Double = UnitConvert.InchesPerUnit(m_Units)
            m_CustomW = Width * ipu
            m_CustomH = Height * ipu
            m_FormID = esriPageFormID.esriPageFormCUSTOM
            Changed()
        End Sub

        ''' <summary>Width and height in page units as the page lies (after orientation).</summary>
        Public Sub QuerySize(ByRef Width As Double, ByRef Height As Double) Implements IPage.QuerySize
            Dim w As Double, h As Double
            Select Case m_FormID
                Case esriPageFormID.esriPageFormCUSTOM
                    w = m_CustomW : h = m_CustomH
                Case esriPageFormID.esriPageFormSameAsPrinter
                    Dim s As SizeF = If(PrinterPaperSize Is Nothing, SizeF.Empty, PrinterPaperSize())
                    If s.IsEmpty Then s = FormSizeInches(esriPageFormID.esriPageFormLetter)
                    w = s.Width : h = s.Height
                Case Else
                    Dim s As SizeF = FormSizeInches(m_FormID)
                    w = s.Width : h = s.Height
            End Select
            Dim shortSide As Double = Math.Min(w, h), longSide As Double = Math.Max(w, h)
            If m_Orientation = 2 Then
                w = longSide : h = shortSide
            Else
                w = shortSide : h = longSide
            End If
            Dim ipu As Double = UnitConvert.InchesPerUnit(m_Units)
            Width = w / ipu
            Height = h / ipu
        End Sub

        Friend Function SizeEnvelope() As IEnvelope
            Dim w As Double, h As Double
            QuerySize(w, h)
            Dim e As New Envelope
            e.PutCoords(0, 0, w, h)
            Return e
        End Function

        Friend Sub CopyFrom(ByVal p As Page)
            m_Orientation = p.m_Orientation
            m_FormID = p.m_FormID
            m_Units = p.m_Units
            m_Mapping = p.m_Mapping
            m_CustomW = p.m_CustomW
            m_CustomH = p.m_CustomH
        End Sub

        Friend Sub SetCustomInches(ByVal w As Double, ByVal h As Double)
            m_CustomW = w
            m_CustomH = h
        End Sub

        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.PageChanged()
        End Sub
    End Class

    Public Interface IPageLayout
        ReadOnly Property Page() As IPage
        Sub ZoomToWhole()
    End Interface

    Public Interface IPageLayout2
        Inherits IPageLayout
        Sub ClearContent()
    End Interface

    ''' <summary>
    ''' The page with its elements (page units, y up from the lower-left corner of the page). It is
    ''' the active view and graphics container of the layout control that shows it.
    ''' </summary>
    Public Class PageLayout
        Implements IPageLayout2, IActiveView, IGraphicsContainer, IGraphicsContainerSelect, IMxdContents

        Private ReadOnly m_Page As New Page
        Private ReadOnly m_Elements As New ElementStore
        Private ReadOnly m_Display As New ScreenDisplay
        ''' <summary>The control showing this layout (it keeps the display transformation up to date).</summary>
        Friend Host As System.Windows.Forms.Control
        Friend Event ViewChanged As EventHandler

        Public Sub New()
            m_Page.Owner = Me
            FitToFrame()
        End Sub

        Friend ReadOnly Property PageObject() As Page
            Get
                Return m_Page
            End Get
        End Property

        Friend ReadOnly Property Elements() As List(Of IElement)
            Get
                Return m_Elements.Items
            End Get
        End Property

        Friend ReadOnly Property Transformation() As DisplayTransformation
            Get
                Return m_Display.Transformation
            End Get
        End Property

        Public ReadOnly Property Page() As IPage Implements IPageLayout.Page
            Get
                Return m_Page
            End Get
        End Property

        ''' <summary>Shows the whole page in the display's device frame with a small margin.</summary>
        Public Sub ZoomToWhole() Implements IPageLayout.ZoomToWhole
            FitToFrame()
            RaiseEvent ViewChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub FitToFrame()
            Dim t As DisplayTransformation = m_Display.Transformation
            Dim r As RectangleF = t.FrameRect
            Dim margin As Single = Math.Max(4.0F, Math.Min(r.Width, r.Height) * 0.04F)
            r.Inflate(-margin, -margin)
            If r.Width <= 0 OrElse r.Height <= 0 Then Exit Sub
            t.Fit(m_Page.SizeEnvelope(), r)
            t.UnitsPerInch = 1 / UnitConvert.InchesPerUnit(m_Page.Units)
        End Sub

        Friend Sub PageChanged()
            FitToFrame()
            RaiseEvent ViewChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub UnitsChanged(ByVal factor As Double)
            m_Elements.ScaleAll(factor)
            PageChanged()
        End Sub

        ''' <summary>Removes every element (the page stays as it is).</summary>
        Public Sub ClearContent() Implements IPageLayout2.ClearContent
            m_Elements.Clear()
            RaiseEvent ViewChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property ScreenDisplay() As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_Display
            End Get
        End Property

        ''' <summary>The device frame of the view (the control's client area when shown).</summary>
        Public ReadOnly Property ExportFrame() As tagRECT Implements IActiveView.ExportFrame
            Get
                Return m_Display.Transformation.DeviceFrame
            End Get
        End Property

        ''' <summary>
        ''' Draws the view on the surface hDC inside pixelBounds: the visible bounds given, or what the
        ''' view shows now (page on its grey background).
        ''' </summary>
        Public Sub Output(ByVal hDC As Integer, ByVal Dpi As Integer, ByRef pixelBounds As tagRECT, ByVal visibleBounds As IEnvelope, ByVal trackCancel As ITrackCancel) Implements IActiveView.Output
            ' As in the map stub, trackCancel is ignored here, so drawing cannot be cancelled part
            ' way, unlike the engine.
            Dim g As Graphics = DeviceContexts.Get(hDC)
            Dim r As RectangleF = RectangleF.FromLTRB(pixelBounds.left, pixelBounds.top, pixelBounds.right, pixelBounds.bottom)
            Dim t As New DisplayTransformation
            t.DeviceFrame = pixelBounds
            t.Resolution = Dpi
            t.Fit(If(visibleBounds, m_Display.Transformation.VisibleBounds), r)
            t.UnitsPerInch = 1 / UnitConvert.InchesPerUnit(m_Page.Units)
            Render(g, t, True, r)
        End Sub

        ''' <summary>Draws page and elements. With background, the area around the page is grey and the page has a shadow.</summary>
        Friend Sub Render(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal background As Boolean, ByVal area As RectangleF)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            Dim pageRect As RectangleF = t.ToDeviceRect(m_Page.SizeEnvelope())
            If background Then
                Using b As New SolidBrush(Drawing.Color.FromArgb(255, 160, 160, 160))
                    g.FillRectangle(b, area)
                End Using
                Using b As New SolidBrush(Drawing.Color.FromArgb(255, 90, 90, 90))
                    g.FillRectangle(b, pageRect.X + 4, pageRect.Y + 4, pageRect.Width, pageRect.Height)
                End Using
            End If
            g.FillRectangle(Brushes.White, pageRect)
            If background Then g.DrawRectangle(Pens.Black, pageRect.X, pageRect.Y, pageRect.Width, pageRect.Height)
            m_Elements.DrawAll(New ScreenDisplay(g, t))
        End Sub

        Public Property Extent() As IEnvelope Implements IActiveView.Extent
            Get
                Return m_Display.Transformation.VisibleBounds
            End Get
            Set(ByVal value As IEnvelope)
                m_Display.Transformation.VisibleBounds = value
                RaiseEvent ViewChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property FullExtent() As IEnvelope Implements IActiveView.FullExtent
            Get
                Return m_Page.SizeEnvelope()
            End Get
        End Property

        Public Sub Refresh() Implements IActiveView.Refresh
            If Host IsNot Nothing Then Host.Invalidate()
        End Sub

        ''' <summary>The map of the first map frame.</summary>
        Public ReadOnly Property FocusMap() As IMap Implements IActiveView.FocusMap
            Get
                ' In this stub the focus map is always the map of the first map frame in element
                ' order, or Nothing when there is none; the engine returns the map of the frame
                ' that has the focus, which need not be the first.
                For Each e As IElement In m_Elements.Items
                    If TypeOf e Is IMapFrame Then Return CType(e, IMapFrame).Map
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property GraphicsContainer() As IGraphicsContainer Implements IActiveView.GraphicsContainer
            Get
                Return Me
            End Get
        End Property

        Public Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer) Implements IGraphicsContainer.AddElement
            m_Elements.Add(Element)
        End Sub

        Public Sub DeleteElement(ByVal Element As IElement) Implements IGraphicsContainer.DeleteElement
            m_Elements.Remove(Element)
        End Sub

        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            m_Elements.Clear()
        End Sub

        ''' <summary>Elements are drawn from their current state, so an update only needs a redraw.</summary>
        Public Sub UpdateElement(ByVal Element As IElement) Implements IGraphicsContainer.UpdateElement
            Refresh()
        End Sub

        Public Sub ResetElements() Implements IGraphicsContainer.Reset
            m_Elements.Reset()
        End Sub

        Public Function NextElement() As IElement Implements IGraphicsContainer.Next
            Return m_Elements.Next()
        End Function

        Public Function LocateElements(ByVal Point As IPoint, ByVal Tolerance As Double) As IEnumElement Implements IGraphicsContainer.LocateElements
            Return m_Elements.Locate(Point, Tolerance)
        End Function

        Public Sub SelectAllElements() Implements IGraphicsContainerSelect.SelectAllElements
            m_Elements.SelectAll()
        End Sub

        Public Sub UnselectAllElements() Implements IGraphicsContainerSelect.UnselectAllElements
            m_Elements.Selected.Clear()
        End Sub

        Public Sub SelectElement(ByVal Element As IElement) Implements IGraphicsContainerSelect.SelectElement
            m_Elements.Select(Element)
        End Sub

        Public ReadOnly Property SelectedElements() As IEnumElement Implements IGraphicsContainerSelect.SelectedElements
            Get
                Return New EnumElement(m_Elements.Selected)
            End Get
        End Property

        Public ReadOnly Property ElementSelectionCount() As Integer Implements IGraphicsContainerSelect.ElementSelectionCount
            Get
                Return m_Elements.Selected.Count
            End Get
        End Property
    End Class

    Public Class PageLayoutClass
        Inherits PageLayout
    End Class

    Public Interface IMapDocument
        Sub Open(ByVal sDocument As String, Optional ByVal bsPassword As String = "")
        Sub [New](ByVal sDocument As String)
        Sub Save(Optional ByVal bUseRelativePaths As Boolean = True, Optional ByVal bCreateThumnbail As Boolean = True)
        Sub SaveAs(ByVal sDocument As String, Optional ByVal bUseRelativePaths As Boolean = True, Optional ByVal bCreateThumnbail As Boolean = True)
        Sub ReplaceContents(ByVal pObject As IMxdContents)
        Function IsReadOnly(ByVal sDocument As String) As Boolean
        Sub Close()
        ReadOnly Property DocumentFilename() As String
        ReadOnly Property UsesRelativePaths() As Boolean
        ReadOnly Property PageLayout() As IPageLayout
        ReadOnly Property MapCount() As Integer
        ReadOnly Property Map(ByVal Index As Integer) As IMap
    End Interface

    ''' <summary>A map document: one page layout read from and written to a template file (see MxFile).</summary>
    Public Class MapDocument
        Implements IMapDocument

        Private m_File As String = ""
        Private m_Layout As PageLayout

        ''' <summary>
        ''' The password argument is ignored in this stub, which reads only its own template format
        ''' through MxFile. The engine opens map document files and uses the password for protected
        ''' documents.
        ''' </summary>
        Public Sub Open(ByVal sDocument As String, Optional ByVal bsPassword As String = "") Implements IMapDocument.Open
            m_Layout = MxFile.Read(sDocument)
            m_File = sDocument
        End Sub

        ''' <summary>Creates the file at once with an empty page, and opens it.</summary>
        Public Sub [New](ByVal sDocument As String) Implements IMapDocument.New
            Dim layout As New PageLayout
            MxFile.Write(sDocument, layout)
            m_Layout = layout
            m_File = sDocument
        End Sub

        ''' <summary>
        ''' In this stub both flags are ignored, so neither relative paths nor a thumbnail follow
        ''' from them. The engine applies them when it saves.
        ''' </summary>
        Public Sub Save(Optional ByVal bUseRelativePaths As Boolean = True, Optional ByVal bCreateThumnbail As Boolean = True) Implements IMapDocument.Save
            If m_File = "" OrElse m_Layout Is Nothing Then Throw New InvalidOperationException("No document is open")
            MxFile.Write(m_File, m_Layout)
        End Sub

        Public Sub SaveAs(ByVal sDocument As String, Optional ByVal bUseRelativePaths As Boolean = True, Optional ByVal bCreateThumnbail As Boolean = True) Implements IMapDocument.SaveAs
            If m_Layout Is Nothing Then Throw New InvalidOperationException("No document is open")
            MxFile.Write(sDocument, m_Layout)
            m_File = sDocument
        End Sub

        ''' <summary>A page layout becomes the document's layout; a map replaces the map of its first map frame.</summary>
        Public Sub ReplaceContents(ByVal pObject As IMxdContents) Implements IMapDocument.ReplaceContents
            If TypeOf pObject Is PageLayout Then
                m_Layout = CType(pObject, PageLayout)
            ElseIf TypeOf pObject Is Map Then
                If m_Layout Is Nothing Then m_Layout = New PageLayout
                For Each e As IElement In m_Layout.Elements
                    If TypeOf e Is IMapFrame Then
                        CType(e, IMapFrame).Map = CType(pObject, Map)
                        Exit Sub
                    End If
                Next
            Else
                Throw New ArgumentException("ReplaceContents: a page layout or a map is expected")
            End If
        End Sub

        ''' <summary>True when the file exists and cannot be written.</summary>
        Public Function IsReadOnly(ByVal sDocument As String) As Boolean Implements IMapDocument.IsReadOnly
            Dim p As String = MxFile.Resolve(sDocument)
            If Not IO.File.Exists(p) Then Return False
            If (IO.File.GetAttributes(p) And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then Return True
            Try
                Using IO.File.Open(p, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                End Using
                Return False
            Catch ex As UnauthorizedAccessException
                Return True
            Catch ex As IO.IOException
                Return True
            End Try
        End Function

        Public Sub Close() Implements IMapDocument.Close
            m_File = ""
            m_Layout = Nothing
        End Sub

        Public ReadOnly Property DocumentFilename() As String Implements IMapDocument.DocumentFilename
            Get
                Return m_File
            End Get
        End Property

        ''' <summary>
        ''' This stub always returns True, whatever was passed to Save, while the engine reports how
        ''' the document stores its data paths.
        ''' </summary>
        Public ReadOnly Property UsesRelativePaths() As Boolean Implements IMapDocument.UsesRelativePaths
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property PageLayout() As IPageLayout Implements IMapDocument.PageLayout
            Get
                Return m_Layout
            End Get
        End Property

        Private Function Maps() As List(Of IMap)
            Dim list As New List(Of IMap)
            If m_Layout Is Nothing Then Return list
            For Each e As IElement In m_Layout.Elements
                If TypeOf e Is IMapFrame Then list.Add(CType(e, IMapFrame).Map)
            Next
            Return list
        End Function

        Public ReadOnly Property MapCount() As Integer Implements IMapDocument.MapCount
            Get
                Return Maps().Count
            End Get
        End Property

        Public ReadOnly Property Map(ByVal Index As Integer) As IMap Implements IMapDocument.Map
            Get
                Return Maps()(Index)
            End Get
        End Property
    End Class

    Public Class MapDocumentClass
        Inherits MapDocument
    End Class

End Namespace
