' Stand-in for the GIS engine (ESRI.ArcGIS.Carto, part 2): layers, the map and its active view.
' Written from the calls in src/print/*.vb and the application's map code.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Interface ILayer
        Property Name() As String
        Property Visible() As Boolean
        ReadOnly Property AreaOfInterest() As IEnvelope
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass() As IFeatureClass
        Property ScaleSymbols() As Boolean
    End Interface

    Public Interface IFeatureLayerDefinition
        Property DefinitionExpression() As String
    End Interface

    ''' <summary>
    ''' A layer over a feature class, drawn with a plain fill and outline (colours settable here,
    ''' outline width in points). DefinitionExpression filters the drawn features.
    ''' </summary>
    Public Class FeatureLayer
        Implements IFeatureLayer, IFeatureLayerDefinition

        Private m_Name As String = ""
        Private m_Visible As Boolean = True
        Private m_Class As IFeatureClass
        Private m_ScaleSymbols As Boolean
        Private m_Definition As String = ""
        Public Property FillColor As IRgbColor = RgbColor.FromColor(Drawing.Color.FromArgb(255, 240, 220, 160))
        Public Property OutlineColor As IRgbColor = RgbColor.FromColor(Drawing.Color.FromArgb(255, 90, 60, 20))
        Public Property OutlineWidth As Double = 1

        Public Property Name() As String Implements ILayer.Name
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = If(value, "")
            End Set
        End Property

        Public Property Visible() As Boolean Implements ILayer.Visible
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
            End Set
        End Property

        Public Property FeatureClass() As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_Class
            End Get
            Set(ByVal value As IFeatureClass)
                m_Class = value
                If m_Name = "" AndAlso value IsNot Nothing Then m_Name = value.AliasName
            End Set
        End Property

        Public Property ScaleSymbols() As Boolean Implements IFeatureLayer.ScaleSymbols
            Get
                Return m_ScaleSymbols
            End Get
            Set(ByVal value As Boolean)
                m_ScaleSymbols = value
            End Set
        End Property

        Public Property DefinitionExpression() As String Implements IFeatureLayerDefinition.DefinitionExpression
            Get
                Return m_Definition
            End Get
            Set(ByVal value As String)
                m_Definition = If(value, "")
            End Set
        End Property

        Friend Function CopyLayer() As FeatureLayer
            Dim c As FeatureLayer = CType(MemberwiseClone(), FeatureLayer)
            c.FillColor = RgbColor.FromColor(RgbColor.ToColor(FillColor, Drawing.Color.Transparent))
            c.OutlineColor = RgbColor.FromColor(RgbColor.ToColor(OutlineColor, Drawing.Color.Black))
            Return c
        End Function

        ''' <summary>The extent of all features of the class.</summary>
        Public ReadOnly Property AreaOfInterest() As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Return Extent()
            End Get
        End Property

        Friend Function Extent() As IEnvelope
            Dim fc As FeatureClass = TryCast(m_Class, FeatureClass)
            If fc Is Nothing Then Return New Envelope
            Return fc.Extent()
        End Function

        ''' <summary>symbolFactor: reference scale / map scale, applied when ScaleSymbols is set.</summary>
        Friend Sub DrawLayer(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal symbolFactor As Double)
            If Not m_Visible Then Exit Sub
            Dim fc As FeatureClass = TryCast(m_Class, FeatureClass)
            If fc Is Nothing Then Exit Sub
            Dim factor As Double = If(m_ScaleSymbols, symbolFactor, 1)
            Dim width As Single = CSng(t.PointsToPixels(OutlineWidth) * factor)
            Dim fill As Drawing.Color = RgbColor.ToColor(FillColor, Drawing.Color.Transparent)
            Dim line As Drawing.Color = RgbColor.ToColor(OutlineColor, Drawing.Color.Black)
            For Each f As Feature In fc.SelectFeatures(m_Definition)
                Painter.DrawGeometry(g, t, f.Shape, fill, line, width, FillColor Is Nothing)
            Next
        End Sub
    End Class

    Public Class FeatureLayerClass
        Inherits FeatureLayer
    End Class

    Public Interface IMap
        Property Name() As String
        ReadOnly Property LayerCount() As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As ILayer
        Sub AddLayer(ByVal Layer As ILayer)
        Sub DeleteLayer(ByVal Layer As ILayer)
        Sub ClearLayers()
        Property ReferenceScale() As Double
        Property MapUnits() As esriUnits
        Property ClipGeometry() As IGeometry
        Property MapScale() As Double
    End Interface

    Public Interface IActiveView
        ReadOnly Property ScreenDisplay() As IScreenDisplay
        ReadOnly Property ExportFrame() As tagRECT
        Sub Output(ByVal hDC As Integer, ByVal Dpi As Integer, ByRef pixelBounds As tagRECT, ByVal visibleBounds As IEnvelope, ByVal trackCancel As ITrackCancel)
        Property Extent() As IEnvelope
        ReadOnly Property FullExtent() As IEnvelope
        Sub Refresh()
        ReadOnly Property FocusMap() As IMap
        ReadOnly Property GraphicsContainer() As IGraphicsContainer
    End Interface

    ''' <summary>Marks what a map document can take as its contents (a page layout or a map).</summary>
    Public Interface IMxdContents
    End Interface

    ''' <summary>
    ''' A map: layers (layer 0 drawn on top), an extent shown on its screen display (device frame
    ''' 800x600 px at 96 dpi unless set), a scale derived from both, and graphics in map units.
    ''' </summary>
    Public Class Map
        Implements IMap, IActiveView, IGraphicsContainer, IGraphicsContainerSelect, IMxdContents, ICopyable

        Private m_Name As String = "Layers"
        Private ReadOnly m_Layers As New List(Of ILayer)
        Private m_ReferenceScale As Double
        Private m_MapUnits As esriUnits = esriUnits.esriMeters
        Private m_Clip As IGeometry
        Private m_HasExtent As Boolean
        Private ReadOnly m_Display As New ScreenDisplay
        Private ReadOnly m_Elements As New ElementStore

        Public Property Name() As String Implements IMap.Name
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = If(value, "")
            End Set
        End Property

        Public ReadOnly Property LayerCount() As Integer Implements IMap.LayerCount
            Get
                Return m_Layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_Layers(Index)
            End Get
        End Property

        ''' <summary>The new layer goes on top (index 0). The first layer sets the extent if none is set.</summary>
        Public Sub AddLayer(ByVal Layer As ILayer) Implements IMap.AddLayer
            m_Layers.Insert(0, Layer)
            If Not m_HasExtent Then
                Dim full As IEnvelope = FullExtent
                If Not full.IsEmpty Then Extent = full
            End If
        End Sub

        Public Sub DeleteLayer(ByVal Layer As ILayer) Implements IMap.DeleteLayer
            m_Layers.Remove(Layer)
        End Sub

        Public Sub ClearLayers() Implements IMap.ClearLayers
            m_Layers.Clear()
        End Sub

        Public Property ReferenceScale() As Double Implements IMap.ReferenceScale
            Get
                Return m_ReferenceScale
            End Get
            Set(ByVal value As Double)
                m_ReferenceScale = value
            End Set
        End Property

        Public Property MapUnits() As esriUnits Implements IMap.MapUnits
            Get
                Return m_MapUnits
            End Get
            Set(ByVal value As esriUnits)
                m_MapUnits = value
            End Set
        End Property

        ''' <summary>Only what lies inside this area is drawn.</summary>
        Public Property ClipGeometry() As IGeometry Implements IMap.ClipGeometry
            Get
                Return m_Clip
            End Get
            Set(ByVal value As IGeometry)
                m_Clip = value
            End Set
        End Property

        Private ReadOnly Property T() As DisplayTransformation
            Get
                Return m_Display.Transformation
            End Get
        End Property

        ''' <summary>1:N of the screen display: ground distance / distance on the screen at its resolution.</summary>
        Public Property MapScale() As Double Implements IMap.MapScale
            Get
                If Not m_HasExtent OrElse T.Scale <= 0 Then Return 0
                Return UnitConvert.MetersPerUnit(m_MapUnits) * T.Resolution / (T.Scale * 0.0254)
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then Exit Property
                Dim e As IEnvelope = Extent
                If e.IsEmpty Then Exit Property
                T.CenterAt((e.XMin + e.XMax) / 2, (e.YMin + e.YMax) / 2, UnitConvert.MetersPerUnit(m_MapUnits) * T.Resolution / (value * 0.0254), T.FrameRect)
                T.UnitsPerInch = T.Resolution / T.Scale
                m_HasExtent = True
            End Set
        End Property

        ''' <summary>The visible extent; a new extent is fitted to the device frame (so it may grow on one side).</summary>
        Public Property Extent() As IEnvelope Implements IActiveView.Extent
            Get
                If Not m_HasExtent Then Return FullExtent
                Return T.VisibleBounds
            End Get
            Set(ByVal value As IEnvelope)
                If value Is Nothing OrElse value.IsEmpty Then Exit Property
                Dim e As IEnvelope = value.Envelope
                If e.Width <= 0 OrElse e.Height <= 0 Then e.Expand(1, 1, False)
                T.Fit(e, T.FrameRect)
                T.UnitsPerInch = T.Resolution / T.Scale
                m_HasExtent = True
            End Set
        End Property

        Public ReadOnly Property FullExtent() As IEnvelope Implements IActiveView.FullExtent
            Get
                Dim e As New Envelope
                For Each l As ILayer In m_Layers
                    If TypeOf l Is FeatureLayer Then e.Union(CType(l, FeatureLayer).Extent())
                Next
                Return e
            End Get
        End Property

        Public ReadOnly Property ScreenDisplay() As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_Display
            End Get
        End Property

        Public ReadOnly Property ExportFrame() As tagRECT Implements IActiveView.ExportFrame
            Get
                Return T.DeviceFrame
            End Get
        End Property

        ''' <summary>Draws the map (visibleBounds or the current extent) into pixelBounds of the surface hDC.</summary>
        Public Sub Output(ByVal hDC As Integer, ByVal Dpi As Integer, ByRef pixelBounds As tagRECT, ByVal visibleBounds As IEnvelope, ByVal trackCancel As ITrackCancel) Implements IActiveView.Output
            ' The trackCancel argument is ignored in this stub, so drawing cannot be cancelled
            ' part way, unlike the engine, which checks the track cancel object while it draws.
            Dim g As Graphics = DeviceContexts.Get(hDC)
            Dim r As RectangleF = RectangleF.FromLTRB(pixelBounds.left, pixelBounds.top, pixelBounds.right, pixelBounds.bottom)
            Dim ext As IEnvelope = If(visibleBounds, Extent)
            If ext.IsEmpty Then Exit Sub
            Dim ft As New DisplayTransformation
            ft.Fit(ext, r)
            DrawContent(g, r, ft, Dpi, 1)
        End Sub

        ''' <summary>
        ''' This stub does nothing here, while the engine's Refresh redraws the whole active view.
        ''' </summary>
        Public Sub Refresh() Implements IActiveView.Refresh
        End Sub

        Public ReadOnly Property FocusMap() As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property GraphicsContainer() As IGraphicsContainer Implements IActiveView.GraphicsContainer
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Draws the map into a frame on a page whose device has ppi pixels per inch.</summary>
        Friend Sub DrawInFrame(ByVal g As Graphics, ByVal r As RectangleF, ByVal ppi As Double)
            Dim ext As IEnvelope = Extent
            If ext.IsEmpty Then Exit Sub
            Dim scale As Double = MapScale
            Dim ft As New DisplayTransformation
            If scale > 0 Then
                ' ppi pixels show one inch of paper, which is scale inches on the ground.
                ft.CenterAt((ext.XMin + ext.XMax) / 2, (ext.YMin + ext.YMax) / 2, ppi * UnitConvert.MetersPerUnit(m_MapUnits) / (scale * 0.0254), r)
            Else
                ft.Fit(ext, r)
                scale = UnitConvert.MetersPerUnit(m_MapUnits) * ppi / (ft.Scale * 0.0254)
            End If
            Dim factor As Double = If(m_ReferenceScale > 0, m_ReferenceScale / scale, 1)
            DrawContent(g, r, ft, ppi, factor)
        End Sub

        Private Sub DrawContent(ByVal g As Graphics, ByVal r As RectangleF, ByVal ft As DisplayTransformation, ByVal ppi As Double, ByVal factor As Double)
            ft.UnitsPerInch = ppi / ft.Scale
            Dim state As GraphicsState = g.Save()
            g.SmoothingMode = SmoothingMode.None
            g.SetClip(r, CombineMode.Intersect)
            If m_Clip IsNot Nothing AndAlso Not m_Clip.IsEmpty Then
                Using path As GraphicsPath = Painter.ToPath(m_Clip, ft, 0)
                    If path IsNot Nothing Then g.SetClip(path, CombineMode.Intersect)
                End Using
            End If
            For i As Integer = m_Layers.Count - 1 To 0 Step -1
                Dim fl As FeatureLayer = TryCast(m_Layers(i), FeatureLayer)
                If fl IsNot Nothing Then fl.DrawLayer(g, ft, factor)
            Next
            Dim textT As DisplayTransformation = ft.Copy()
            textT.UnitsPerInch = ppi * factor / ft.Scale
            m_Elements.DrawAll(New ScreenDisplay(g, textT))
            g.Restore(state)
        End Sub

        Public Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer) Implements IGraphicsContainer.AddElement
            m_Elements.Add(Element)
        End Sub

        Public Sub DeleteElement(ByVal Element As IElement) Implements IGraphicsContainer.DeleteElement
            m_Elements.Remove(Element)
        End Sub

        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            m_Elements.Clear()
        End Sub

        ''' <summary>
        ''' This stub does nothing here, while in the engine this call tells the container that the
        ''' element has changed.
        ''' </summary>
        Public Sub UpdateElement(ByVal Element As IElement) Implements IGraphicsContainer.UpdateElement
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

        ''' <summary>A copy with its own layer objects (sharing the feature classes), extent, scales and clip.</summary>
        Friend Function CopyObject() As Object Implements ICopyable.CopyObject
            Dim c As New Map
            c.OverwriteFrom(Me)
            Return c
        End Function

        Friend Sub OverwriteFrom(ByVal source As Object) Implements ICopyable.OverwriteFrom
            Dim s As Map = CType(source, Map)
            If s Is Me Then Exit Sub
            m_Name = s.m_Name
            m_Layers.Clear()
            For Each l As ILayer In s.m_Layers
                If TypeOf l Is FeatureLayer Then
                    m_Layers.Add(CType(l, FeatureLayer).CopyLayer())
                Else
                    m_Layers.Add(l)
                End If
            Next
            m_ReferenceScale = s.m_ReferenceScale
            m_MapUnits = s.m_MapUnits
            m_Clip = GeometryOps.CloneGeometry(s.m_Clip)
            m_Display.Transformation = s.T.Copy()
            m_HasExtent = s.m_HasExtent
            m_Elements.Clear()
            For Each e As IElement In s.m_Elements.Items
                m_Elements.Add(e)
            Next
        End Sub
    End Class

    Public Class MapClass
        Inherits Map
    End Class

End Namespace
