' Stand-in for the GIS engine (ESRI.ArcGIS.Geometry): points, envelopes and polygons, with the
' Simplify/Intersect the print module uses to clip the printed map. Written from the callers.
Imports System.Collections.Generic

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
    End Enum

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

    Public Interface IGeometry
        ReadOnly Property GeometryType() As esriGeometryType
        ReadOnly Property Envelope() As IEnvelope
        ReadOnly Property IsEmpty() As Boolean
        Sub SetEmpty()
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X() As Double
        Property Y() As Double
        Sub PutCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin() As Double
        Property YMin() As Double
        Property XMax() As Double
        Property YMax() As Double
        ReadOnly Property Width() As Double
        ReadOnly Property Height() As Double
        ReadOnly Property UpperLeft() As IPoint
        ReadOnly Property UpperRight() As IPoint
        ReadOnly Property LowerLeft() As IPoint
        ReadOnly Property LowerRight() As IPoint
        Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
        Sub CenterAt(ByVal p As IPoint)
        Sub Union(ByVal inEnvelope As IEnvelope)
        Sub Expand(ByVal dx As Double, ByVal dy As Double, ByVal asRatio As Boolean)
        Sub Offset(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface IPointCollection
        ReadOnly Property PointCount() As Integer
        ReadOnly Property Point(ByVal i As Integer) As IPoint
        Sub AddPoint(ByVal inPoint As IPoint, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
    End Interface

    Public Interface IPolygon
        Inherits IGeometry
        Sub Close()
        ReadOnly Property ExteriorRingCount() As Integer
    End Interface

    Public Interface IArea
        ReadOnly Property Area() As Double
        ReadOnly Property Centroid() As IPoint
    End Interface

    Public Interface ITopologicalOperator
        Sub Simplify()
        Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry
    End Interface

    Public Class Point
        Implements IPoint

        Private m_X As Double = Double.NaN
        Private m_Y As Double = Double.NaN

        Public Sub New()
        End Sub

        Friend Sub New(ByVal x As Double, ByVal y As Double)
            m_X = x
            m_Y = y
        End Sub

        Public Property X() As Double Implements IPoint.X
            Get
                Return m_X
            End Get
            Set(ByVal value As Double)
                m_X = value
            End Set
        End Property

        Public Property Y() As Double Implements IPoint.Y
            Get
                Return m_Y
            End Get
            Set(ByVal value As Double)
                m_Y = value
            End Set
        End Property

        Public Sub PutCoords(ByVal X As Double, ByVal Y As Double) Implements IPoint.PutCoords
            m_X = X
            m_Y = Y
        End Sub

        Public ReadOnly Property GeometryType() As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New Envelope
                If Not IsEmpty Then e.PutCoords(m_X, m_Y, m_X, m_Y)
                Return e
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(m_X) OrElse Double.IsNaN(m_Y)
            End Get
        End Property

        Public Sub SetEmpty() Implements IGeometry.SetEmpty
            m_X = Double.NaN
            m_Y = Double.NaN
        End Sub
    End Class

    Public Class PointClass
        Inherits Point
    End Class

    Public Class Envelope
        Implements IEnvelope, ITopologicalOperator

        Private m_XMin As Double = Double.NaN
        Private m_YMin As Double = Double.NaN
        Private m_XMax As Double = Double.NaN
        Private m_YMax As Double = Double.NaN

        Public Property XMin() As Double Implements IEnvelope.XMin
            Get
                Return m_XMin
            End Get
            Set(ByVal value As Double)
                m_XMin = value
            End Set
        End Property

        Public Property YMin() As Double Implements IEnvelope.YMin
            Get
                Return m_YMin
            End Get
            Set(ByVal value As Double)
                m_YMin = value
            End Set
        End Property

        Public Property XMax() As Double Implements IEnvelope.XMax
            Get
                Return m_XMax
            End Get
            Set(ByVal value As Double)
                m_XMax = value
            End Set
        End Property

        Public Property YMax() As Double Implements IEnvelope.YMax
            Get
                Return m_YMax
            End Get
            Set(ByVal value As Double)
                m_YMax = value
            End Set
        End Property

        Public ReadOnly Property Width() As Double Implements IEnvelope.Width
            Get
                If IsEmpty Then Return 0
                Return m_XMax - m_XMin
            End Get
        End Property

        Public ReadOnly Property Height() As Double Implements IEnvelope.Height
            Get
                If IsEmpty Then Return 0
                Return m_YMax - m_YMin
            End Get
        End Property

        Public ReadOnly Property UpperLeft() As IPoint Implements IEnvelope.UpperLeft
            Get
                Return New Point(m_XMin, m_YMax)
            End Get
        End Property

        Public ReadOnly Property UpperRight() As IPoint Implements IEnvelope.UpperRight
            Get
                Return New Point(m_XMax, m_YMax)
            End Get
        End Property

        Public ReadOnly Property LowerLeft() As IPoint Implements IEnvelope.LowerLeft
            Get
                Return New Point(m_XMin, m_YMin)
            End Get
        End Property

        Public ReadOnly Property LowerRight() As IPoint Implements IEnvelope.LowerRight
            Get
                Return New Point(m_XMax, m_YMin)
            End Get
        End Property

        ''' <summary>The corners are sorted, so any two opposite corners may be given.</summary>
        Public Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) Implements IEnvelope.PutCoords
            m_XMin = Math.Min(XMin, XMax)
            m_XMax = Math.Max(XMin, XMax)
            m_YMin = Math.Min(YMin, YMax)
            m_YMax = Math.Max(YMin, YMax)
        End Sub

        Public Sub CenterAt(ByVal p As IPoint) Implements IEnvelope.CenterAt
            Dim w As Double = Width / 2, h As Double = Height / 2
            PutCoords(p.X - w, p.Y - h, p.X + w, p.Y + h)
        End Sub

        Public Sub Union(ByVal inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then Exit Sub
            If IsEmpty Then
                PutCoords(inEnvelope.XMin, inEnvelope.YMin, inEnvelope.XMax, inEnvelope.YMax)
            Else
                PutCoords(Math.Min(m_XMin, inEnvelope.XMin), Math.Min(m_YMin, inEnvelope.YMin), Math.Max(m_XMax, inEnvelope.XMax), Math.Max(m_YMax, inEnvelope.YMax))
            End If
        End Sub

        ''' <summary>With asRatio the sides are multiplied around the centre, else dx/dy are added on each side.</summary>
        Public Sub Expand(ByVal dx As Double, ByVal dy As Double, ByVal asRatio As Boolean) Implements IEnvelope.Expand
            If IsEmpty Then Exit Sub
            Dim cx As Double = (m_XMin + m_XMax) / 2, cy As Double = (m_YMin + m_YMax) / 2
            If asRatio Then
                Dim w As Double = Width * dx / 2, h As Double = Height * dy / 2
                PutCoords(cx - w, cy - h, cx + w, cy + h)
            Else
                PutCoords(m_XMin - dx, m_YMin - dy, m_XMax + dx, m_YMax + dy)
            End If
        End Sub

        Public Sub Offset(ByVal X As Double, ByVal Y As Double) Implements IEnvelope.Offset
            PutCoords(m_XMin + X, m_YMin + Y, m_XMax + X, m_YMax + Y)
        End Sub

        Public ReadOnly Property GeometryType() As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New Envelope
                If Not IsEmpty Then e.PutCoords(m_XMin, m_YMin, m_XMax, m_YMax)
                Return e
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(m_XMin) OrElse Double.IsNaN(m_YMin) OrElse Double.IsNaN(m_XMax) OrElse Double.IsNaN(m_YMax)
            End Get
        End Property

        Public Sub SetEmpty() Implements IGeometry.SetEmpty
            m_XMin = Double.NaN : m_YMin = Double.NaN : m_XMax = Double.NaN : m_YMax = Double.NaN
        End Sub

        Public Sub Simplify() Implements ITopologicalOperator.Simplify
            If Not IsEmpty Then PutCoords(m_XMin, m_YMin, m_XMax, m_YMax)
        End Sub

        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Return Polygon.FromEnvelope(Me).Intersect(other, resultDimension)
        End Function
    End Class

    ''' <summary>Coordinates of a ring vertex.</summary>
    Friend Structure XY
        Public X As Double
        Public Y As Double
        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    ''' <summary>
    ''' A polygon of one or more rings (holes by the even-odd rule). AddPoint adds to the last ring;
    ''' a ring is closed implicitly.
    ''' </summary>
    Public Class Polygon
        Implements IPolygon, IPointCollection, ITopologicalOperator, IArea

        Friend ReadOnly Rings As New List(Of List(Of XY))

        Friend Shared Function FromEnvelope(ByVal e As IEnvelope) As Polygon
            Dim p As New Polygon
            If e Is Nothing OrElse e.IsEmpty Then Return p
            p.AddRing(New XY() {New XY(e.XMin, e.YMin), New XY(e.XMin, e.YMax), New XY(e.XMax, e.YMax), New XY(e.XMax, e.YMin)})
            Return p
        End Function

        ''' <summary>Any area geometry as a polygon (a copy for polygons); Nothing for others.</summary>
        Friend Shared Function AsPolygon(ByVal g As IGeometry) As Polygon
            If TypeOf g Is Polygon Then Return CType(g, Polygon).Clone()
            If TypeOf g Is IEnvelope Then Return FromEnvelope(CType(g, IEnvelope))
            Return Nothing
        End Function

        Friend Sub AddRing(ByVal pts As IEnumerable(Of XY))
            Rings.Add(New List(Of XY)(pts))
        End Sub

        Friend Function Clone() As Polygon
            Dim p As New Polygon
            For Each r As List(Of XY) In Rings
                p.AddRing(r)
            Next
            Return p
        End Function

        Public ReadOnly Property PointCount() As Integer Implements IPointCollection.PointCount
            Get
                ' Each ring is counted without a closing vertex, because Close drops it, so a
                ' closed square gives 4 here. In ArcObjects a closed ring repeats its first point,
                ' and the same square counts 5.
                Dim n As Integer = 0
                For Each r As List(Of XY) In Rings
                    n += r.Count
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property Point(ByVal i As Integer) As IPoint Implements IPointCollection.Point
            Get
                For Each r As List(Of XY) In Rings
                    If i < r.Count Then Return New Point(r(i).X, r(i).Y)
                    i -= r.Count
                Next
                Throw New ArgumentOutOfRangeException("i")
            End Get
        End Property

        Public Sub AddPoint(ByVal inPoint As IPoint, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing) Implements IPointCollection.AddPoint
            ' The before and after arguments are ignored, and the point always goes to the end of
            ' the last ring. ArcObjects inserts it at the given position when either argument is
            ' set.
            If Rings.Count = 0 Then Rings.Add(New List(Of XY))
            Rings(Rings.Count - 1).Add(New XY(inPoint.X, inPoint.Y))
        End Sub

        ''' <summary>Drops a repeated closing vertex; the next AddPoint starts a new ring.</summary>
        Public Sub Close() Implements IPolygon.Close
            ' ArcObjects' Close joins each ring's last point back to its first. This stub instead
            ' removes a repeated closing vertex and starts a new empty ring, so later AddPoint
            ' calls build a separate ring.
            If Rings.Count = 0 Then Exit Sub
            Dim r As List(Of XY) = Rings(Rings.Count - 1)
            If r.Count > 1 AndAlso r(0).X = r(r.Count - 1).X AndAlso r(0).Y = r(r.Count - 1).Y Then r.RemoveAt(r.Count - 1)
            Rings.Add(New List(Of XY))
        End Sub

        Public ReadOnly Property ExteriorRingCount() As Integer Implements IPolygon.ExteriorRingCount
            Get
                ' Every ring with three or more vertices is counted, holes included, whereas
                ' ArcObjects counts only exterior rings. A square with one hole gives 2 here and 1
                ' there.
                Dim n As Integer = 0
                For Each r As List(Of XY) In Rings
                    If r.Count >= 3 Then n += 1
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property GeometryType() As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Public ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New Envelope
                For Each r As List(Of XY) In Rings
                    For Each p As XY In r
                        If e.IsEmpty Then
                            e.PutCoords(p.X, p.Y, p.X, p.Y)
                        Else
                            e.PutCoords(Math.Min(e.XMin, p.X), Math.Min(e.YMin, p.Y), Math.Max(e.XMax, p.X), Math.Max(e.YMax, p.Y))
                        End If
                    Next
                Next
                Return e
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                For Each r As List(Of XY) In Rings
                    If r.Count >= 3 Then Return False
                Next
                Return True
            End Get
        End Property

        Public Sub SetEmpty() Implements IGeometry.SetEmpty
            Rings.Clear()
        End Sub

        Private Shared Function SignedArea(ByVal r As List(Of XY)) As Double
            Dim a As Double = 0
            For i As Integer = 0 To r.Count - 1
                Dim p As XY = r(i), q As XY = r((i + 1) Mod r.Count)
                a += p.X * q.Y - q.X * p.Y
            Next
            Return a / 2
        End Function

        Public ReadOnly Property Area() As Double Implements IArea.Area
            Get
                ' Ring areas are added as absolute values, so a hole adds to the total. In
                ' ArcObjects a hole's area is subtracted: a 10 by 10 square with a 2 by 2 hole
                ' gives 104 here against 96 there.
                Dim a As Double = 0
                For Each r As List(Of XY) In Rings
                    If r.Count >= 3 Then a += Math.Abs(SignedArea(r))
                Next
                Return a
            End Get
        End Property

        Public ReadOnly Property Centroid() As IPoint Implements IArea.Centroid
            Get
                ' This returns the centre of the bounding envelope, not the centre of gravity that
                ' ArcObjects computes. The two differ for any shape that is not symmetric, such as
                ' an L.
                Dim e As IEnvelope = Envelope
                If e.IsEmpty Then Return New Point
                Return New Point((e.XMin + e.XMax) / 2, (e.YMin + e.YMax) / 2)
            End Get
        End Property

        ''' <summary>Removes repeated vertices and rings with fewer than three vertices.</summary>
        Public Sub Simplify() Implements ITopologicalOperator.Simplify
            ' This stub only drops consecutive repeated vertices, a repeated closing vertex, and
            ' rings with fewer than three vertices or zero area. It does not reorient rings, split
            ' self-intersections or merge overlapping rings as the ArcObjects Simplify does.
            For i As Integer = Rings.Count - 1 To 0 Step -1
                Dim r As List(Of XY) = Rings(i)
                For j As Integer = r.Count - 1 To 1 Step -1
                    If r(j).X = r(j - 1).X AndAlso r(j).Y = r(j - 1).Y Then r.RemoveAt(j)
                Next
                If r.Count > 1 AndAlso r(0).X = r(r.Count - 1).X AndAlso r(0).Y = r(r.Count - 1).Y Then r.RemoveAt(r.Count - 1)
                If r.Count < 3 OrElse SignedArea(r) = 0 Then Rings.RemoveAt(i)
            Next
        End Sub

        ''' <summary>
        ''' Clips every ring by the other area (Sutherland-Hodgman); exact when the other geometry is
        ''' convex, e.g. an envelope or a rectangular print region. Only its first ring is used.
        ''' </summary>
        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            ' resultDimension is ignored and the result is always a polygon, and a point or
            ' polyline passed as other throws NotSupportedException. ArcObjects honours the
            ' requested dimension and accepts those geometry types. Holes and further rings of
            ' other take no part in the clipping.
            Dim clip As Polygon = AsPolygon(other)
            If clip Is Nothing Then Throw New NotSupportedException("Intersect: the other geometry must be a polygon or an envelope")
            clip.Simplify()
            Dim result As New Polygon
            If clip.Rings.Count = 0 Then Return result
            Dim c As List(Of XY) = clip.Rings(0)
            Dim ccw As Boolean = SignedArea(c) > 0
            For Each r As List(Of XY) In Rings
                Dim output As New List(Of XY)(r)
                For i As Integer = 0 To c.Count - 1
                    If output.Count = 0 Then Exit For
                    Dim a As XY = c(i), b As XY = c((i + 1) Mod c.Count)
                    Dim input As New List(Of XY)(output)
                    output.Clear()
                    For j As Integer = 0 To input.Count - 1
                        Dim p As XY = input(j), q As XY = input((j + 1) Mod input.Count)
                        Dim pIn As Boolean = Inside(a, b, p, ccw), qIn As Boolean = Inside(a, b, q, ccw)
                        If pIn Then output.Add(p)
                        If pIn <> qIn Then output.Add(Cross(a, b, p, q))
                    Next
                Next
                If output.Count >= 3 Then result.AddRing(output)
            Next
            result.Simplify()
            Return result
        End Function

        Private Shared Function Inside(ByVal a As XY, ByVal b As XY, ByVal p As XY, ByVal ccw As Boolean) As Boolean
            Dim cross As Double = (b.X - a.X) * (p.Y - a.Y) - (b.Y - a.Y) * (p.X - a.X)
            Return If(ccw, cross >= 0, cross <= 0)
        End Function

        Private Shared Function Cross(ByVal a As XY, ByVal b As XY, ByVal p As XY, ByVal q As XY) As XY
            Dim d1x As Double = b.X - a.X, d1y As Double = b.Y - a.Y
            Dim d2x As Double = q.X - p.X, d2y As Double = q.Y - p.Y
            Dim den As Double = d1x * d2y - d1y * d2x
            If den = 0 Then Return p
            Dim t As Double = ((a.X - p.X) * d1y - (a.Y - p.Y) * d1x) / (-den)
            Return New XY(p.X + t * d2x, p.Y + t * d2y)
        End Function

        ''' <summary>Even-odd point-in-polygon test.</summary>
        Friend Function Contains(ByVal x As Double, ByVal y As Double) As Boolean
            Dim inside As Boolean = False
            For Each r As List(Of XY) In Rings
                Dim j As Integer = r.Count - 1
                For i As Integer = 0 To r.Count - 1
                    If ((r(i).Y > y) <> (r(j).Y > y)) AndAlso (x < (r(j).X - r(i).X) * (y - r(i).Y) / (r(j).Y - r(i).Y) + r(i).X) Then inside = Not inside
                    j = i
                Next
            Next
            Return inside
        End Function
    End Class

    Public Class PolygonClass
        Inherits Polygon
    End Class

    Public Class EnvelopeClass
        Inherits Envelope
    End Class

    ''' <summary>Copies and scales geometries of this stand-in.</summary>
    Friend Module GeometryOps
        Public Function CloneGeometry(ByVal g As IGeometry) As IGeometry
            If g Is Nothing Then Return Nothing
            If TypeOf g Is IPoint Then
                Dim p As IPoint = CType(g, IPoint)
                Dim c As New Point
                If Not p.IsEmpty Then c.PutCoords(p.X, p.Y)
                Return c
            End If
            If TypeOf g Is IEnvelope Then Return g.Envelope
            If TypeOf g Is Polygon Then Return CType(g, Polygon).Clone()
            Return g
        End Function

        ''' <summary>Multiplies every coordinate by f (a change of units).</summary>
        Public Sub ScaleGeometry(ByVal g As IGeometry, ByVal f As Double)
            If g Is Nothing OrElse g.IsEmpty Then Exit Sub
            If TypeOf g Is IPoint Then
                Dim p As IPoint = CType(g, IPoint)
                p.PutCoords(p.X * f, p.Y * f)
            ElseIf TypeOf g Is IEnvelope Then
                Dim e As IEnvelope = CType(g, IEnvelope)
                e.PutCoords(e.XMin * f, e.YMin * f, e.XMax * f, e.YMax * f)
            ElseIf TypeOf g Is Polygon Then
                For Each r As List(Of XY) In CType(g, Polygon).Rings
                    For i As Integer = 0 To r.Count - 1
                        r(i) = New XY(r(i).X * f, r(i).Y * f)
                    Next
                Next
            End If
        End Sub
    End Module

End Namespace
