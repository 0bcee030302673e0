' Stand-in for the GIS engine (ESRI.ArcGIS.Display): colours, text symbols, the screen display and
' its transformation between device pixels and page/map units. Written from the callers.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Enum esriTextHorizontalAlignment
        esriTHALeft = 0
        esriTHACenter = 1
        esriTHARight = 2
        esriTHAFull = 3
    End Enum

    Public Enum esriTextVerticalAlignment
        esriTVATop = 0
        esriTVACenter = 1
        esriTVABaseline = 2
        esriTVABottom = 3
    End Enum

    <Flags()> Public Enum esriDrawPhase
        esriDPGeography = 1
        esriDPAnnotation = 2
        esriDPSelection = 4
    End Enum

    Public Enum esriDrawStyle
        esriDSNormal = 0
        esriDSHollow = 1
    End Enum

    Public Interface IColor
        Property RGB() As Integer
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red() As Integer
        Property Green() As Integer
        Property Blue() As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor

        Private m_Red As Integer, m_Green As Integer, m_Blue As Integer

        Public Property Red() As Integer Implements IRgbColor.Red
            Get
                Return m_Red
            End Get
            Set(ByVal value As Integer)
                m_Red = Math.Max(0, Math.Min(255, value))
            End Set
        End Property

        Public Property Green() As Integer Implements IRgbColor.Green
            Get
                Return m_Green
            End Get
            Set(ByVal value As Integer)
                m_Green = Math.Max(0, Math.Min(255, value))
            End Set
        End Property

        Public Property Blue() As Integer Implements IRgbColor.Blue
            Get
                Return m_Blue
            End Get
            Set(ByVal value As Integer)
                m_Blue = Math.Max(0, Math.Min(255, value))
            End Set
        End Property

        ''' <summary>Red in the low byte, blue in the third.</summary>
        Public Property RGB() As Integer Implements IColor.RGB
            Get
                Return m_Red Or (m_Green << 8) Or (m_Blue << 16)
            End Get
            Set(ByVal value As Integer)
                m_Red = value And &HFF
                m_Green = (value >> 8) And &HFF
                m_Blue = (value >> 16) And &HFF
            End Set
        End Property

        Friend Shared Function FromColor(ByVal c As Color) As RgbColor
            Dim r As New RgbColor
            r.Red = c.R : r.Green = c.G : r.Blue = c.B
            Return r
        End Function

        Friend Shared Function ToColor(ByVal c As IColor, ByVal fallback As Color) As Color
            If c Is Nothing Then Return fallback
            Dim v As Integer = c.RGB
            Return Color.FromArgb(v And &HFF, (v >> 8) And &HFF, (v >> 16) And &HFF)
        End Function
    End Class

    Public Interface ITextSymbol
        Property Text() As String
        Property Size() As Double
        Property Color() As IColor
        Property Angle() As Double
        Property HorizontalAlignment() As esriTextHorizontalAlignment
        Property VerticalAlignment() As esriTextVerticalAlignment
    End Interface

    Public Interface IFormattedTextSymbol
        Inherits ITextSymbol
        Property CharacterSpacing() As Double
        Property Leading() As Double
    End Interface

    ''' <summary>
    ''' A text symbol. Font name and style are plain properties here (the element edits them through
    ''' ISymbolCollectionElement). Size is in points.
    ''' </summary>
    Public Class TextSymbol
        Implements IFormattedTextSymbol

        Private m_Text As String = ""
        Private m_Size As Double = 10
        Private m_Color As IColor = New RgbColor
        Private m_Angle As Double
        Private m_HAlign As esriTextHorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
        Private m_VAlign As esriTextVerticalAlignment = esriTextVerticalAlignment.esriTVACenter
        Private m_CharacterSpacing As Double
        Private m_Leading As Double

        Private m_FontName As String = "宋体"

        ''' <summary>The family used to draw: the name given if installed, else the installed family that stands in for it.</summary>
        Public Property FontName As String
            Get
                Return Painter.ResolveFamily(m_FontName)
            End Get
            Set(ByVal value As String)
                m_FontName = value
            End Set
        End Property
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean

        Public Property Text() As String Implements ITextSymbol.Text
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = If(value, "")
            End Set
        End Property

        Public Property Size() As Double Implements ITextSymbol.Size
            Get
                Return m_Size
            End Get
            Set(ByVal value As Double)
                m_Size = value
            End Set
        End Property

        Public Property Color() As IColor Implements ITextSymbol.Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As IColor)
                m_Color = value
            End Set
        End Property

        Public Property Angle() As Double Implements ITextSymbol.Angle
            Get
                Return m_Angle
            End Get
            Set(ByVal value As Double)
                m_Angle = value
            End Set
        End Property

        Public Property HorizontalAlignment() As esriTextHorizontalAlignment Implements ITextSymbol.HorizontalAlignment
            Get
                Return m_HAlign
            End Get
            Set(ByVal value As esriTextHorizontalAlignment)
                m_HAlign = value
            End Set
        End Property

        Public Property VerticalAlignment() As esriTextVerticalAlignment Implements ITextSymbol.VerticalAlignment
            Get
                Return m_VAlign
            End Get
            Set(ByVal value As esriTextVerticalAlignment)
                m_VAlign = value
            End Set
        End Property

        ''' <summary>Extra space between characters, in points.</summary>
        Public Property CharacterSpacing() As Double Implements IFormattedTextSymbol.CharacterSpacing
            Get
                Return m_CharacterSpacing
            End Get
            Set(ByVal value As Double)
                m_CharacterSpacing = value
            End Set
        End Property

        ''' <summary>Extra space between lines, in points.</summary>
        Public Property Leading() As Double Implements IFormattedTextSymbol.Leading
            Get
                Return m_Leading
            End Get
            Set(ByVal value As Double)
                m_Leading = value
            End Set
        End Property

        Friend Function Clone() As TextSymbol
            Dim t As TextSymbol = CType(MemberwiseClone(), TextSymbol)
            t.m_Color = RgbColor.FromColor(RgbColor.ToColor(m_Color, Drawing.Color.Black))
            Return t
        End Function

        ''' <summary>Takes what another symbol carries (any ITextSymbol); font data only from a TextSymbol.</summary>
        Friend Shared Function From(ByVal s As ITextSymbol) As TextSymbol
            If s Is Nothing Then Return New TextSymbol
            If TypeOf s Is TextSymbol Then Return CType(s, TextSymbol)
            Dim t As New TextSymbol
            t.Text = s.Text : t.Size = s.Size : t.Color = s.Color : t.Angle = s.Angle
            t.HorizontalAlignment = s.HorizontalAlignment : t.VerticalAlignment = s.VerticalAlignment
            If TypeOf s Is IFormattedTextSymbol Then
                t.CharacterSpacing = CType(s, IFormattedTextSymbol).CharacterSpacing
                t.Leading = CType(s, IFormattedTextSymbol).Leading
            End If
            Return t
        End Function
    End Class

    Public Class TextSymbolClass
        Inherits TextSymbol
    End Class

    Public Interface IDisplayTransformation
        Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint
        Sub FromMapPoint(ByVal mapPoint As IPoint, ByRef X As Integer, ByRef Y As Integer)
        Property VisibleBounds() As IEnvelope
        Property DeviceFrame() As tagRECT
        Property Resolution() As Double
    End Interface

    ''' <summary>
    ''' Maps world units (page units or map units, y up) to device pixels (y down):
    ''' device x = (x - OriginX) * Scale, device y = (OriginY - y) * Scale.
    ''' </summary>
    Public Class DisplayTransformation
        Implements IDisplayTransformation

        Friend Scale As Double = 1
        Friend OriginX As Double
        Friend OriginY As Double
        ''' <summary>World units per inch (page units per inch on a page; metres on a map).</summary>
        Friend UnitsPerInch As Double = 1
        Private m_Frame As tagRECT
        Private m_Resolution As Double = 96

        Public Sub New()
            m_Frame.right = 800
            m_Frame.bottom = 600
        End Sub

        ''' <summary>Device pixels per inch on the world, used to size points (text, lines).</summary>
        Friend ReadOnly Property PixelsPerInch() As Double
            Get
                Return Scale * UnitsPerInch
            End Get
        End Property

        Friend Function PointsToPixels(ByVal pt As Double) As Single
            Return CSng(pt * PixelsPerInch / 72)
        End Function

        Friend Function ToDevice(ByVal x As Double, ByVal y As Double) As PointF
            Return New PointF(CSng((x - OriginX) * Scale), CSng((OriginY - y) * Scale))
        End Function

        Friend Function ToDeviceRect(ByVal e As IEnvelope) As RectangleF
            Dim a As PointF = ToDevice(e.XMin, e.YMax), b As PointF = ToDevice(e.XMax, e.YMin)
            Return RectangleF.FromLTRB(a.X, a.Y, b.X, b.Y)
        End Function

        ''' <summary>Shows the whole world rectangle centred in the device rectangle.</summary>
        Friend Sub Fit(ByVal world As IEnvelope, ByVal device As RectangleF)
            If world Is Nothing OrElse world.IsEmpty OrElse world.Width <= 0 OrElse world.Height <= 0 OrElse device.Width <= 0 OrElse device.Height <= 0 Then Exit Sub
            Dim s As Double = Math.Min(device.Width / world.Width, device.Height / world.Height)
            CenterAt((world.XMin + world.XMax) / 2, (world.YMin + world.YMax) / 2, s, device)
        End Sub

        ''' <summary>Puts world (cx, cy) at the centre of the device rectangle at s pixels per unit.</summary>
        Friend Sub CenterAt(ByVal cx As Double, ByVal cy As Double, ByVal s As Double, ByVal device As RectangleF)
            Scale = s
            OriginX = cx - (device.X + device.Width / 2) / s
            OriginY = cy + (device.Y + device.Height / 2) / s
        End Sub

        Friend Function Copy() As DisplayTransformation
            Return CType(MemberwiseClone(), DisplayTransformation)
        End Function

        Public Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim p As New ESRI.ArcGIS.Geometry.Point
            p.PutCoords(OriginX + X / Scale, OriginY - Y / Scale)
            Return p
        End Function

        Public Sub FromMapPoint(ByVal mapPoint As IPoint, ByRef X As Integer, ByRef Y As Integer) Implements IDisplayTransformation.FromMapPoint
            Dim d As PointF = ToDevice(mapPoint.X, mapPoint.Y)
            X = CInt(Math.Round(d.X))
            Y = CInt(Math.Round(d.Y))
        End Sub

        ''' <summary>The world rectangle seen in the device frame; setting it fits it into the frame.</summary>
        Public Property VisibleBounds() As IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Dim a As IPoint = ToMapPoint(m_Frame.left, m_Frame.bottom), b As IPoint = ToMapPoint(m_Frame.right, m_Frame.top)
                Dim e As New Envelope
                e.PutCoords(a.X, a.Y, b.X, b.Y)
                Return e
            End Get
            Set(ByVal value As IEnvelope)
                Fit(value, FrameRect)
            End Set
        End Property

        Public Property DeviceFrame() As tagRECT Implements IDisplayTransformation.DeviceFrame
            Get
                Return m_Frame
            End Get
            Set(ByVal value As tagRECT)
                m_Frame = value
            End Set
        End Property

        Friend ReadOnly Property FrameRect() As RectangleF
            Get
                Return RectangleF.FromLTRB(m_Frame.left, m_Frame.top, m_Frame.right, m_Frame.bottom)
            End Get
        End Property

        ''' <summary>Device dots per inch (96 on screen).</summary>
        Public Property Resolution() As Double Implements IDisplayTransformation.Resolution
            Get
                Return m_Resolution
            End Get
            Set(ByVal value As Double)
                m_Resolution = value
            End Set
        End Property
    End Class

    Public Interface IDisplay
        ReadOnly Property DisplayTransformation() As IDisplayTransformation
        Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short)
        Sub FinishDrawing()
    End Interface

    Public Interface IScreenDisplay
        Inherits IDisplay
    End Interface

    ''' <summary>
    ''' A display: a transformation plus, while drawing, the surface drawn on. Drawing on a display
    ''' with no surface (outside StartDrawing or a paint) draws nothing; the next refresh shows it.
    ''' </summary>
    Public Class ScreenDisplay
        Implements IScreenDisplay

        Friend Transformation As DisplayTransformation
        Friend Surface As Graphics

        Public Sub New()
            Transformation = New DisplayTransformation
        End Sub

        Friend Sub New(ByVal g As Graphics, ByVal t As DisplayTransformation)
            Surface = g
            Transformation = t
        End Sub

        Public ReadOnly Property DisplayTransformation() As IDisplayTransformation Implements IDisplay.DisplayTransformation
            Get
                Return Transformation
            End Get
        End Property

        Public Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short) Implements IDisplay.StartDrawing
            ' The cacheID argument is ignored and drawing always goes straight to the surface
            ' found for hDC, whereas ESRI's screen display uses it to choose which display cache
            ' to draw into.
            Surface = DeviceContexts.Get(hDC)
        End Sub

        Public Sub FinishDrawing() Implements IDisplay.FinishDrawing
            Surface = Nothing
        End Sub
    End Class

    Public Class CancelTracker
        Implements ITrackCancel

        Private m_Cancelled As Boolean

        Public Sub Cancel() Implements ITrackCancel.Cancel
            m_Cancelled = True
        End Sub

        ''' <summary>
        ''' Only a prior call to Cancel ends the work here; ESRI's tracker can also report a stop
        ''' after a key press or click when its CancelOnKeyPress or CancelOnClick options are set.
        ''' </summary>
        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            Return Not m_Cancelled
        End Function

        Public Sub Reset() Implements ITrackCancel.Reset
            m_Cancelled = False
        End Sub
    End Class

    Public Class CancelTrackerClass
        Inherits CancelTracker
    End Class

    ''' <summary>Drawing helpers shared by elements and layers.</summary>
    Friend Module Painter
        Private m_Families As List(Of String)

        ''' <summary>The named family if installed, else a family that has CJK glyphs.</summary>
        Public Function ResolveFamily(ByVal name As String) As String
            If m_Families Is Nothing Then
                m_Families = New List(Of String)
                Using c As New System.Drawing.Text.InstalledFontCollection
                    For Each f As FontFamily In c.Families
                        m_Families.Add(f.Name)
                    Next
                End Using
            End If
            If Not String.IsNullOrEmpty(name) AndAlso m_Families.Contains(name) Then Return name
            For Each n As String In New String() {"WenQuanYi Zen Hei", "WenQuanYi Micro Hei", "Noto Sans CJK SC", "Droid Sans Fallback", "AR PL UMing CN"}
                If m_Families.Contains(n) Then Return n
            Next
            Return FontFamily.GenericSansSerif.Name
        End Function

        Public Function MakeFont(ByVal s As TextSymbol, ByVal px As Single) As Font
            Dim style As FontStyle = FontStyle.Regular
            If s.Bold Then style = style Or FontStyle.Bold
            If s.Italic Then style = style Or FontStyle.Italic
            If s.Underline Then style = style Or FontStyle.Underline
            Return New Font(s.FontName, Math.Max(1.0F, px), style, GraphicsUnit.World)
        End Function

        ''' <summary>
        ''' Draws text anchored at device point p and returns the device bounds it covers (before
        ''' rotation). Character spacing and leading are in points, scaled by ptToPx.
        ''' </summary>
        Public Function DrawText(ByVal g As Graphics, ByVal s As TextSymbol, ByVal text As String, ByVal p As PointF, ByVal sizePx As Single, ByVal ptToPx As Single) As RectangleF
            Dim lines() As String = If(text, "").Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
            Using f As Font = MakeFont(s, sizePx), b As New SolidBrush(RgbColor.ToColor(s.Color, Color.Black))
                Dim fmt As StringFormat = StringFormat.GenericTypographic
                Dim spacing As Single = CSng(s.CharacterSpacing) * ptToPx
                Dim lineH As Single = f.GetHeight(g) + CSng(s.Leading) * ptToPx
                Dim widths(lines.Length - 1) As Single
                Dim maxW As Single = 0
                For i As Integer = 0 To lines.Length - 1
                    widths(i) = LineWidth(g, lines(i), f, fmt, spacing)
                    maxW = Math.Max(maxW, widths(i))
                Next
                Dim totalH As Single = lineH * lines.Length
                Dim top As Single
                Select Case s.VerticalAlignment
                    Case esriTextVerticalAlignment.esriTVATop : top = 0
                    Case esriTextVerticalAlignment.esriTVACenter : top = -totalH / 2
                    Case esriTextVerticalAlignment.esriTVABaseline
                        top = -f.FontFamily.GetCellAscent(f.Style) * f.Size / f.FontFamily.GetEmHeight(f.Style)
                    Case Else : top = -totalH
                End Select
                Dim left As Single
                Select Case s.HorizontalAlignment
                    Case esriTextHorizontalAlignment.esriTHACenter : left = -maxW / 2
                    Case esriTextHorizontalAlignment.esriTHARight : left = -maxW
                    ' esriTHAFull falls into this case, so full-justified text is drawn
                    ' left-aligned, whereas ESRI's text symbols spread such text across the full
                    ' width.
                    Case Else : left = 0
                End Select
                Dim state As GraphicsState = g.Save()
                g.TranslateTransform(p.X, p.Y)
                If s.Angle <> 0 Then g.RotateTransform(CSng(-s.Angle))
                For i As Integer = 0 To lines.Length - 1
                    Dim x As Single = left
                    If s.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter Then x = -widths(i) / 2
                    If s.HorizontalAlignment = esriTextHorizontalAlignment.esriTHARight Then x = -widths(i)
                    Dim y As Single = top + i * lineH
                    If spacing = 0 Then
                        g.DrawString(lines(i), f, b, x, y, fmt)
                    Else
                        For Each ch As Char In lines(i)
                            g.DrawString(ch.ToString(), f, b, x, y, fmt)
                            x += g.MeasureString(ch.ToString(), f, PointF.Empty, fmt).Width + spacing
                        Next
                    End If
                Next
                g.Restore(state)
                Return New RectangleF(p.X + left, p.Y + top, maxW, totalH)
            End Using
        End Function

        Private Function LineWidth(ByVal g As Graphics, ByVal line As String, ByVal f As Font, ByVal fmt As StringFormat, ByVal spacing As Single) As Single
            If spacing = 0 Then Return g.MeasureString(line, f, PointF.Empty, fmt).Width
            Dim w As Single = 0
            For Each ch As Char In line
                w += g.MeasureString(ch.ToString(), f, PointF.Empty, fmt).Width + spacing
            Next
            Return w
        End Function

        ''' <summary>A device path for an area or point geometry; Nothing for others.</summary>
        Public Function ToPath(ByVal geom As IGeometry, ByVal t As DisplayTransformation, ByVal pointRadiusPx As Single) As GraphicsPath
            If geom Is Nothing OrElse geom.IsEmpty Then Return Nothing
            Dim path As New GraphicsPath(FillMode.Alternate)
            If TypeOf geom Is IPoint Then
                Dim p As PointF = t.ToDevice(CType(geom, IPoint).X, CType(geom, IPoint).Y)
                path.AddEllipse(p.X - pointRadiusPx, p.Y - pointRadiusPx, 2 * pointRadiusPx, 2 * pointRadiusPx)
                Return path
            End If
            Dim poly As Polygon = Polygon.AsPolygon(geom)
            If poly Is Nothing Then Return Nothing
            For Each r As List(Of XY) In poly.Rings
                If r.Count < 2 Then Continue For
                Dim pts(r.Count - 1) As PointF
                For i As Integer = 0 To r.Count - 1
                    pts(i) = t.ToDevice(r(i).X, r(i).Y)
                Next
                path.AddPolygon(pts)
            Next
            Return path
        End Function

        Public Sub DrawGeometry(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal geom As IGeometry, ByVal fill As Color, ByVal outline As Color, ByVal outlinePx As Single, ByVal hollow As Boolean)
            Using path As GraphicsPath = ToPath(geom, t, Math.Max(2.0F, t.PointsToPixels(3)))
                If path Is Nothing Then Exit Sub
                If Not hollow AndAlso fill.A > 0 Then
                    Using b As New SolidBrush(fill)
                        g.FillPath(b, path)
                    End Using
                End If
                Using pen As New Pen(outline, Math.Max(1.0F, outlinePx))
                    g.DrawPath(pen, path)
                End Using
            End Using
        End Sub
    End Module

End Namespace
