' Stand-in for the GIS engine (ESRI.ArcGIS.Carto, part 1): graphic elements of a page or map
' (text, polygon, group, map frame, legend frame) and their containers. Written from the callers.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Interface IElement
        Property Geometry() As IGeometry
        Sub Draw(ByVal Display As IDisplay, ByVal trackCancel As ITrackCancel)
        ''' <summary>True when (x, y), in the container's units, lies on the element within tolerance.</summary>
        Function HitTest(ByVal x As Double, ByVal y As Double, ByVal tolerance As Double) As Boolean
    End Interface

    Public Interface IEnumElement
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer)
        Sub DeleteElement(ByVal Element As IElement)
        Sub DeleteAllElements()
        Sub UpdateElement(ByVal Element As IElement)
        Sub Reset()
        Function [Next]() As IElement
        ''' <summary>Elements under the point (container units), topmost first.</summary>
        Function LocateElements(ByVal Point As IPoint, ByVal Tolerance As Double) As IEnumElement
    End Interface

    Public Interface IGraphicsContainerSelect
        Sub SelectAllElements()
        Sub UnselectAllElements()
        Sub SelectElement(ByVal Element As IElement)
        ReadOnly Property SelectedElements() As IEnumElement
        ReadOnly Property ElementSelectionCount() As Integer
    End Interface

    Public Class EnumElement
        Implements IEnumElement

        Private ReadOnly m_List As List(Of IElement)
        Private m_Index As Integer

        Friend Sub New(ByVal list As IEnumerable(Of IElement))
            m_List = New List(Of IElement)(list)
        End Sub

        Public Sub Reset() Implements IEnumElement.Reset
            m_Index = 0
        End Sub

        Public Function [Next]() As IElement Implements IEnumElement.Next
            If m_Index >= m_List.Count Then Return Nothing
            m_Index += 1
            Return m_List(m_Index - 1)
        End Function
    End Class

    ''' <summary>The element list and selection shared by the page layout and the map.</summary>
    Friend Class ElementStore
        Public ReadOnly Items As New List(Of IElement)
        Public ReadOnly Selected As New List(Of IElement)
        Private m_Cursor As Integer

        Public Sub Add(ByVal e As IElement)
            If e Is Nothing Then Throw New ArgumentNullException("Element")
            If Not Items.Contains(e) Then Items.Add(e)
        End Sub

        Public Sub Remove(ByVal e As IElement)
            Items.Remove(e)
            Selected.Remove(e)
        End Sub

        Public Sub Clear()
            Items.Clear()
            Selected.Clear()
            m_Cursor = 0
        End Sub

        Public Sub Reset()
            m_Cursor = 0
        End Sub

        Public Function [Next]() As IElement
            If m_Cursor >= Items.Count Then Return Nothing
            m_Cursor += 1
            Return Items(m_Cursor - 1)
        End Function

        Public Function Locate(ByVal p As IPoint, ByVal tol As Double) As IEnumElement
            Dim hits As New List(Of IElement)
            For i As Integer = Items.Count - 1 To 0 Step -1
                If Items(i).HitTest(p.X, p.Y, tol) Then hits.Add(Items(i))
            Next
            Return New EnumElement(hits)
        End Function

        Public Sub SelectAll()
            Selected.Clear()
            Selected.AddRange(Items)
        End Sub

        Public Sub [Select](ByVal e As IElement)
            If Items.Contains(e) AndAlso Not Selected.Contains(e) Then Selected.Add(e)
        End Sub

        Public Sub DrawAll(ByVal display As IDisplay)
            For Each e As IElement In Items.ToArray()
                e.Draw(display, Nothing)
            Next
        End Sub

        ''' <summary>Scales every element's geometry in place (a change of page units).</summary>
        Public Sub ScaleAll(ByVal f As Double)
            For Each e As IElement In Items
                GeometryOps.ScaleGeometry(e.Geometry, f)
            Next
        End Sub
    End Class

    Friend Module ElementHelp
        Public Function Contains(ByVal bounds As IEnvelope, ByVal x As Double, ByVal y As Double, ByVal tol As Double) As Boolean
            If bounds Is Nothing OrElse bounds.IsEmpty Then Return False
            Return x >= bounds.XMin - tol AndAlso x <= bounds.XMax + tol AndAlso y >= bounds.YMin - tol AndAlso y <= bounds.YMax + tol
        End Function

        ''' <summary>The world envelope of a device rectangle.</summary>
        Public Function ToWorld(ByVal t As DisplayTransformation, ByVal r As RectangleF) As IEnvelope
            Dim e As New Envelope
            e.PutCoords(t.OriginX + r.Left / t.Scale, t.OriginY - r.Bottom / t.Scale, t.OriginX + r.Right / t.Scale, t.OriginY - r.Top / t.Scale)
            Return e
        End Function

        Public Function Surface(ByVal display As IDisplay, ByRef t As DisplayTransformation) As Graphics
            Dim sd As ScreenDisplay = TryCast(display, ScreenDisplay)
            If sd Is Nothing OrElse sd.Surface Is Nothing Then Return Nothing
            t = sd.Transformation
            Return sd.Surface
        End Function
    End Module

    Public Interface ITextElement
        Property Text() As String
        Property ScaleText() As Boolean
        Property Symbol() As ITextSymbol
    End Interface

    Public Interface ISymbolCollectionElement
        Property Text() As String
        Property FontName() As String
        Property Size() As Double
        Property Color() As IColor
        Property Bold() As Boolean
        Property Italic() As Boolean
        Property Underline() As Boolean
        Property HorizontalAlignment() As esriTextHorizontalAlignment
        Property VerticalAlignment() As esriTextVerticalAlignment
        Property CharacterSpacing() As Double
        Property Leading() As Double
    End Interface

    ''' <summary>
    ''' Text at a point. The element keeps the symbol it is given (no copy), so edits through
    ''' ISymbolCollectionElement change that symbol.
    ''' </summary>
    Public Class TextElement
        Implements IElement, ITextElement, ISymbolCollectionElement

        Private m_Text As String = ""
        Private m_ScaleText As Boolean
        Private m_Symbol As TextSymbol = New TextSymbol
        Private m_Geometry As IGeometry
        Friend LastBounds As IEnvelope

        Public Property Geometry() As IGeometry Implements IElement.Geometry
            Get
                Return m_Geometry
            End Get
            Set(ByVal value As IGeometry)
                m_Geometry = value
                LastBounds = Nothing
            End Set
        End Property

        Public Property Text() As String Implements ITextElement.Text, ISymbolCollectionElement.Text
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = If(value, "")
            End Set
        End Property

        Public Property ScaleText() As Boolean Implements ITextElement.ScaleText
            Get
                Return m_ScaleText
            End Get
            Set(ByVal value As Boolean)
                m_ScaleText = value
            End Set
        End Property

        Public Property Symbol() As ITextSymbol Implements ITextElement.Symbol
            Get
                Return m_Symbol
            End Get
            Set(ByVal value As ITextSymbol)
                m_Symbol = TextSymbol.From(value)
            End Set
        End Property

        Public Property FontName() As String Implements ISymbolCollectionElement.FontName
            Get
                Return m_Symbol.FontName
            End Get
            Set(ByVal value As String)
                m_Symbol.FontName = value
            End Set
        End Property

        Public Property Size() As Double Implements ISymbolCollectionElement.Size
            Get
                Return m_Symbol.Size
            End Get
            Set(ByVal value As Double)
                m_Symbol.Size = value
            End Set
        End Property

        Public Property Color() As IColor Implements ISymbolCollectionElement.Color
            Get
                Return m_Symbol.Color
            End Get
            Set(ByVal value As IColor)
                m_Symbol.Color = value
            End Set
        End Property

        Public Property Bold() As Boolean Implements ISymbolCollectionElement.Bold
            Get
                Return m_Symbol.Bold
            End Get
            Set(ByVal value As Boolean)
                m_Symbol.Bold = value
            End Set
        End Property

        Public Property Italic() As Boolean Implements ISymbolCollectionElement.Italic
            Get
                Return m_Symbol.Italic
            End Get
            Set(ByVal value As Boolean)
                m_Symbol.Italic = value
            End Set
        End Property

        Public Property Underline() As Boolean Implements ISymbolCollectionElement.Underline
            Get
                Return m_Symbol.Underline
            End Get
            Set(ByVal value As Boolean)
                m_Symbol.Underline = value
            End Set
        End Property

        Public Property HorizontalAlignment() As esriTextHorizontalAlignment Implements ISymbolCollectionElement.HorizontalAlignment
            Get
                Return m_Symbol.HorizontalAlignment
            End Get
            Set(ByVal value As esriTextHorizontalAlignment)
                m_Symbol.HorizontalAlignment = value
            End Set
        End Property

        Public Property VerticalAlignment() As esriTextVerticalAlignment Implements ISymbolCollectionElement.VerticalAlignment
            Get
                Return m_Symbol.VerticalAlignment
            End Get
            Set(ByVal value As esriTextVerticalAlignment)
                m_Symbol.VerticalAlignment = value
            End Set
        End Property

        Public Property CharacterSpacing() As Double Implements ISymbolCollectionElement.CharacterSpacing
            Get
                Return m_Symbol.CharacterSpacing
            End Get
            Set(ByVal value As Double)
                m_Symbol.CharacterSpacing = value
            End Set
        End Property

        Public Property Leading() As Double Implements ISymbolCollectionElement.Leading
            Get
                Return m_Symbol.Leading
            End Get
            Set(ByVal value As Double)
                m_Symbol.Leading = value
            End Set
        End Property

        Public Sub Draw(ByVal Display As IDisplay, ByVal trackCancel As ITrackCancel) Implements IElement.Draw
            Dim t As DisplayTransformation = Nothing
            Dim g As Graphics = ElementHelp.Surface(Display, t)
            Dim p As IPoint = TryCast(m_Geometry, IPoint)
            If p Is Nothing AndAlso m_Geometry IsNot Nothing AndAlso Not m_Geometry.IsEmpty Then
                Dim e As IEnvelope = m_Geometry.Envelope
                p = New ESRI.ArcGIS.Geometry.Point
                p.PutCoords((e.XMin + e.XMax) / 2, (e.YMin + e.YMax) / 2)
            End If
            If g Is Nothing OrElse p Is Nothing OrElse p.IsEmpty Then Exit Sub
            Dim r As RectangleF = Painter.DrawText(g, m_Symbol, m_Text, t.ToDevice(p.X, p.Y), t.PointsToPixels(m_Symbol.Size), t.PointsToPixels(1))
            LastBounds = ElementHelp.ToWorld(t, r)
        End Sub

        ''' <summary>Uses the bounds of the last drawing; before any drawing, a box of the text's rough size.</summary>
        Public Function HitTest(ByVal x As Double, ByVal y As Double, ByVal tolerance As Double) As Boolean Implements IElement.HitTest
            If LastBounds IsNot Nothing Then Return ElementHelp.Contains(LastBounds, x, y, tolerance)
            Dim p As IPoint = TryCast(m_Geometry, IPoint)
            If p Is Nothing OrElse p.IsEmpty Then Return False
            Return Math.Abs(p.X - x) <= tolerance AndAlso Math.Abs(p.Y - y) <= tolerance
        End Function
    End Class

    Public Class TextElementClass
        Inherits TextElement
    End Class

    ''' <summary>An area (polygon or envelope) drawn with an outline and an optional fill (Nothing: hollow).</summary>
    Public Class PolygonElement
        Implements IElement

        Private m_Geometry As IGeometry
        ''' <summary>
        ''' FillColor, OutlineColor and OutlineWidth exist only in this stub. In ArcObjects, a
        ''' polygon element's look comes from the fill symbol set through IFillShapeElement.
        ''' </summary>
        Public Property FillColor As IRgbColor
        Public Property OutlineColor As IRgbColor = New RgbColor
        ''' <summary>Outline width in points.</summary>
        Public Property OutlineWidth As Double = 1

        Public Property Geometry() As IGeometry Implements IElement.Geometry
            Get
                Return m_Geometry
            End Get
            Set(ByVal value As IGeometry)
                m_Geometry = value
            End Set
        End Property

        Public Sub Draw(ByVal Display As IDisplay, ByVal trackCancel As ITrackCancel) Implements IElement.Draw
            Dim t As DisplayTransformation = Nothing
            Dim g As Graphics = ElementHelp.Surface(Display, t)
            If g Is Nothing OrElse m_Geometry Is Nothing Then Exit Sub
            Dim fill As System.Drawing.Color = If(FillColor Is Nothing, System.Drawing.Color.Transparent, RgbColor.ToColor(FillColor, System.Drawing.Color.White))
            Painter.DrawGeometry(g, t, m_Geometry, fill, RgbColor.ToColor(OutlineColor, System.Drawing.Color.Black), t.PointsToPixels(OutlineWidth), FillColor Is Nothing)
        End Sub

        ''' <summary>Inside a filled area, or near the outline of a hollow one.</summary>
        Public Function HitTest(ByVal x As Double, ByVal y As Double, ByVal tolerance As Double) As Boolean Implements IElement.HitTest
            If m_Geometry Is Nothing OrElse m_Geometry.IsEmpty Then Return False
            Dim env As IEnvelope = m_Geometry.Envelope
            If Not ElementHelp.Contains(env, x, y, tolerance) Then Return False
            If FillColor IsNot Nothing Then Return True
            Return Not ElementHelp.Contains(env, x, y, -tolerance)
        End Function
    End Class

    Public Class PolygonElementClass
        Inherits PolygonElement
    End Class

    Public Interface IGroupElement
        ReadOnly Property ElementCount() As Integer
        ReadOnly Property Element(ByVal Index As Integer) As IElement
        Sub AddElement(ByVal Element As IElement)
        Sub ClearElements()
    End Interface

    Public Class GroupElement
        Implements IElement, IGroupElement

        Friend ReadOnly Members As New List(Of IElement)

        Public ReadOnly Property ElementCount() As Integer Implements IGroupElement.ElementCount
            Get
                Return Members.Count
            End Get
        End Property

        Public ReadOnly Property Element(ByVal Index As Integer) As IElement Implements IGroupElement.Element
            Get
                Return Members(Index)
            End Get
        End Property

        Public Sub AddElement(ByVal Element As IElement) Implements IGroupElement.AddElement
            Members.Add(Element)
        End Sub

        Public Sub ClearElements() Implements IGroupElement.ClearElements
            Members.Clear()
        End Sub

        ''' <summary>The envelope of the members; setting it moves the group so its lower-left corner lands there.</summary>
        Public Property Geometry() As IGeometry Implements IElement.Geometry
            Get
                Dim e As New Envelope
                For Each m As IElement In Members
                    If m.Geometry IsNot Nothing AndAlso Not m.Geometry.IsEmpty Then e.Union(m.Geometry.Envelope)
                Next
                Return e
            End Get
            Set(ByVal value As IGeometry)
                Dim cur As IEnvelope = CType(Geometry, IEnvelope)
                If value Is Nothing OrElse value.IsEmpty OrElse cur.IsEmpty Then Exit Property
                Dim dx As Double = value.Envelope.XMin - cur.XMin, dy As Double = value.Envelope.YMin - cur.YMin
                For Each m As IElement In Members
                    Dim g As IGeometry = m.Geometry
                    If TypeOf g Is IPoint Then
                        CType(g, IPoint).PutCoords(CType(g, IPoint).X + dx, CType(g, IPoint).Y + dy)
                    ElseIf TypeOf g Is IEnvelope Then
                        CType(g, IEnvelope).Offset(dx, dy)
                    End If
                Next
            End Set
        End Property

        Public Sub Draw(ByVal Display As IDisplay, ByVal trackCancel As ITrackCancel) Implements IElement.Draw
            For Each m As IElement In Members
                m.Draw(Display, trackCancel)
            Next
        End Sub

        Public Function HitTest(ByVal x As Double, ByVal y As Double, ByVal tolerance As Double) As Boolean Implements IElement.HitTest
            For Each m As IElement In Members
                If m.HitTest(x, y, tolerance) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Interface IMapSurround
        Property Name() As String
        Property Map() As IMap
    End Interface

    ''' <summary>A legend: one patch and name per visible layer of its map.</summary>
    Public Class Legend
        Implements IMapSurround

        Private m_Name As String = "Legend"
        Private m_Map As IMap

        Public Property Name() As String Implements IMapSurround.Name
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = If(value, "")
            End Set
        End Property

        Public Property Map() As IMap Implements IMapSurround.Map
            Get
                Return m_Map
            End Get
            Set(ByVal value As IMap)
                m_Map = value
            End Set
        End Property

        Friend Sub DrawIn(ByVal g As Graphics, ByVal r As RectangleF, ByVal t As DisplayTransformation)
            Dim state As GraphicsState = g.Save()
            g.SetClip(r, CombineMode.Intersect)
            Dim pad As Single = t.PointsToPixels(4)
            Dim title As New TextSymbol
            title.Size = 10 : title.Bold = True
            title.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
            title.VerticalAlignment = esriTextVerticalAlignment.esriTVATop
            Dim tr As RectangleF = Painter.DrawText(g, title, m_Name, New PointF(r.Left + pad, r.Top + pad), t.PointsToPixels(10), t.PointsToPixels(1))
            Dim y As Single = tr.Bottom + pad
            Dim item As New TextSymbol
            item.Size = 8
            item.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
            item.VerticalAlignment = esriTextVerticalAlignment.esriTVACenter
            Dim patchW As Single = t.PointsToPixels(16), patchH As Single = t.PointsToPixels(10)
            If m_Map IsNot Nothing Then
                For i As Integer = 0 To m_Map.LayerCount - 1
                    Dim lyr As ILayer = m_Map.Layer(i)
                    If Not lyr.Visible Then Continue For
                    Dim fill As System.Drawing.Color = System.Drawing.Color.LightGray, outline As System.Drawing.Color = System.Drawing.Color.Black
                    If TypeOf lyr Is FeatureLayer Then
                        fill = RgbColor.ToColor(CType(lyr, FeatureLayer).FillColor, fill)
                        outline = RgbColor.ToColor(CType(lyr, FeatureLayer).OutlineColor, outline)
                    End If
                    Dim patch As New RectangleF(r.Left + pad, y, patchW, patchH)
                    Using b As New SolidBrush(fill), p As New Pen(outline, 1)
                        g.FillRectangle(b, patch)
                        g.DrawRectangle(p, patch.X, patch.Y, patch.Width, patch.Height)
                    End Using
                    Painter.DrawText(g, item, lyr.Name, New PointF(patch.Right + pad, patch.Top + patchH / 2), t.PointsToPixels(8), t.PointsToPixels(1))
                    y += patchH + pad
                Next
            End If
            g.Restore(state)
        End Sub
    End Class

    Public Interface IMapSurroundFrame
        Property MapSurround() As IMapSurround
        Property MapFrame() As IMapFrame
    End Interface

    Public Class MapSurroundFrame
        Implements IElement, IMapSurroundFrame

        Private m_Geometry As IGeometry
        Private m_Surround As IMapSurround
        Private m_Frame As IMapFrame

        Public Property MapSurround() As IMapSurround Implements IMapSurroundFrame.MapSurround
            Get
                Return m_Surround
            End Get
            Set(ByVal value As IMapSurround)
                m_Surround = value
            End Set
        End Property

        Public Property MapFrame() As IMapFrame Implements IMapSurroundFrame.MapFrame
            Get
                Return m_Frame
            End Get
            Set(ByVal value As IMapFrame)
                m_Frame = value
                If m_Surround IsNot Nothing AndAlso value IsNot Nothing Then m_Surround.Map = value.Map
            End Set
        End Property

        Public Property Geometry() As IGeometry Implements IElement.Geometry
            Get
                Return m_Geometry
            End Get
            Set(ByVal value As IGeometry)
                m_Geometry = value
            End Set
        End Property

        Public Sub Draw(ByVal Display As IDisplay, ByVal trackCancel As ITrackCancel) Implements IElement.Draw
            Dim t As DisplayTransformation = Nothing
            Dim g As Graphics = ElementHelp.Surface(Display, t)
            If g Is Nothing OrElse m_Geometry Is Nothing OrElse m_Geometry.IsEmpty Then Exit Sub
            Dim r As RectangleF = t.ToDeviceRect(m_Geometry.Envelope)
            Using b As New SolidBrush(System.Drawing.Color.White), p As New Pen(System.Drawing.Color.Black, Math.Max(1.0F, t.PointsToPixels(0.5)))
                g.FillRectangle(b, r)
                g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
            End Using
            ' The legend follows the frame's current map, which PrintByReplace refills.
            If m_Frame IsNot Nothing AndAlso m_Surround IsNot Nothing Then m_Surround.Map = m_Frame.Map
            Dim lg As Legend = TryCast(m_Surround, Legend)
            If lg IsNot Nothing Then lg.DrawIn(g, r, t)
        End Sub

        Public Function HitTest(ByVal x As Double, ByVal y As Double, ByVal tolerance As Double) As Boolean Implements IElement.HitTest
            Return m_Geometry IsNot Nothing AndAlso ElementHelp.Contains(m_Geometry.Envelope, x, y, tolerance)
        End Function
    End Class

    Public Interface IMapFrame
        Property Map() As IMap
        Function CreateSurroundFrame(ByVal CLSID As UID, ByVal optionalStyle As IMapSurround) As IMapSurroundFrame
    End Interface

    ''' <summary>A rectangle on the page that shows a map at the map's scale, centred on the map's extent.</summary>
    Public Class MapFrame
        Implements IElement, IMapFrame

        Private m_Geometry As IGeometry
        Private m_Map As IMap = New Map

        Public Property Map() As IMap Implements IMapFrame.Map
            Get
                Return m_Map
            End Get
            Set(ByVal value As IMap)
                m_Map = value
            End Set
        End Property

        Public Property Geometry() As IGeometry Implements IElement.Geometry
            Get
                Return m_Geometry
            End Get
            Set(ByVal value As IGeometry)
                m_Geometry = value
            End Set
        End Property

        ''' <summary>Legends only ("esriCarto.Legend"); the style, if given, supplies the surround.</summary>
        Public Function CreateSurroundFrame(ByVal CLSID As UID, ByVal optionalStyle As IMapSurround) As IMapSurroundFrame Implements IMapFrame.CreateSurroundFrame
            Dim surround As IMapSurround = optionalStyle
            If surround Is Nothing Then
                Dim id As String = If(CLSID Is Nothing OrElse CLSID.Value Is Nothing, "", CLSID.Value.ToString())
                ' Only legends are built here, and any other CLSID without a style throws. In
                ' ArcObjects the map frame also creates other surrounds, such as scale bars and
                ' north arrows.
                If Not id.Equals("esriCarto.Legend", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Map surround not supported: " & id)
                surround = New Legend
            End If
            Dim f As New MapSurroundFrame
            f.MapSurround = surround
            f.MapFrame = Me
            Return f
        End Function

        Public Sub Draw(ByVal Display As IDisplay, ByVal trackCancel As ITrackCancel) Implements IElement.Draw
            Dim t As DisplayTransformation = Nothing
            Dim g As Graphics = ElementHelp.Surface(Display, t)
            If g Is Nothing OrElse m_Geometry Is Nothing OrElse m_Geometry.IsEmpty Then Exit Sub
            Dim r As RectangleF = t.ToDeviceRect(m_Geometry.Envelope)
            Dim m As Map = TryCast(m_Map, Map)
            If m IsNot Nothing Then m.DrawInFrame(g, r, t.PixelsPerInch)
            Using p As New Pen(System.Drawing.Color.Black, Math.Max(1.0F, t.PointsToPixels(0.75)))
                g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
            End Using
        End Sub

        Public Function HitTest(ByVal x As Double, ByVal y As Double, ByVal tolerance As Double) As Boolean Implements IElement.HitTest
            Return m_Geometry IsNot Nothing AndAlso ElementHelp.Contains(m_Geometry.Envelope, x, y, tolerance)
        End Function
    End Class

    Public Class MapFrameClass
        Inherits MapFrame
    End Class

End Namespace
