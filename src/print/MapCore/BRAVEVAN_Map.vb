' Wraps one IMap for the print code and exposes the same object as IActiveView and
' IGraphicsContainer. It keeps an optional print-region polygon set by callers and records its
' construction moment as a fixed display time. GetLyrPolygon merges the extents of the feature
' layers into a closed rectangle. SetMapExtent and SetMapScale change what the active view shows.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

Namespace MapCore
    ''' <summary>
    ''' 主地图：包装 IMap 及其活动视图，保存用户定义的打印范围（DefinedRegion）和当前显示时间。
    ''' </summary>
    Public Class BRAVEVAN_Map

#Region " 成员变量 "
        Private m_Map As IMap
        Private m_DefinedRegion As IPolygon
        ''' <summary>
        ''' Set only in the constructor, so ShowTime returns the same value for the object's whole
        ''' life.
        ''' </summary>
        Private m_ShowTime As DateTime
#End Region

#Region " 构造函数 "
        ''' <summary>
        ''' 构造函数：显示时间取当前时间
        ''' </summary>
        Public Sub New(ByVal map As IMap)
            m_Map = map
            m_ShowTime = DateTime.Now
        End Sub
#End Region

#Region " 属性定义 "
        ''' <summary>
        ''' 地图
        ''' </summary>
        Public ReadOnly Property Map() As IMap
            Get
                Return m_Map
            End Get
        End Property

        ''' <summary>
        ''' 地图的活动视图
        ''' </summary>
        Public ReadOnly Property ActiveView() As IActiveView
            Get
                ' A direct cast of the wrapped map, so changes made through Map, ActiveView and
                ' GraphicsCon all reach one object.
                Return CType(m_Map, IActiveView)
            End Get
        End Property

        ''' <summary>
        ''' 地图的图形容器（标注等临时元素）
        ''' </summary>
        Public ReadOnly Property GraphicsCon() As IGraphicsContainer
            Get
                Return CType(m_Map, IGraphicsContainer)
            End Get
        End Property

        ''' <summary>
        ''' 打印范围：未定义时为 Nothing
        ''' </summary>
        Public Property DefinedRegion() As IPolygon
            Get
                Return m_DefinedRegion
            End Get
            Set(ByVal Value As IPolygon)
                m_DefinedRegion = Value
            End Set
        End Property
#End Region

#Region " 公有成员函数 "
        ''' <summary>
        ''' 读取地图当前比例尺（1:N 的 N）
        ''' </summary>
        Public Function UpdateMapScale() As Double
            ' Returns the map's current scale and changes nothing.
            Return m_Map.MapScale
        End Function

        ''' <summary>
        ''' 显示时间，格式与 STARTTIME/ENDTIME 字段相同，可按字符串比较
        ''' </summary>
        Public Function ShowTime() As String
            ' HH is the 24-hour clock. With hh, an afternoon time would sort before a morning time
            ' of the same day.
            Return m_ShowTime.ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        ''' <summary>
        ''' 图层类型
        ''' </summary>
        Public Function GetMapLayerType(ByVal pLayer As ILayer) As BRAVEVAN_EnumLayerType
            ' Any other layer, and Nothing, gives UnknownLayer because TypeOf is False for both.
            If TypeOf pLayer Is IFeatureLayer Then Return BRAVEVAN_EnumLayerType.FeatureLayer
            Return BRAVEVAN_EnumLayerType.UnknownLayer
        End Function

        ''' <summary>
        ''' 主地图范围多边形：所有矢量图层范围的外包矩形；没有矢量图层时为 Nothing
        ''' </summary>
        Public Function GetLyrPolygon() As IPolygon
            Dim pEnv As IEnvelope = Nothing
            For iLoop As Integer = 0 To m_Map.LayerCount - 1
                If GetMapLayerType(m_Map.Layer(iLoop)) <> BRAVEVAN_EnumLayerType.FeatureLayer Then Continue For
                Dim pLyrEnv As IEnvelope = m_Map.Layer(iLoop).AreaOfInterest
                If pLyrEnv Is Nothing Then Continue For
                ' The first usable extent is copied into a new envelope, so the later Union calls
                ' never alter a layer's own AreaOfInterest. Layers with no extent are skipped. For
                ' example, layers spanning x 1000–1300 and 1200–1500 give 1000–1500.
                If pEnv Is Nothing Then
                    pEnv = New Envelope
                    pEnv.PutCoords(pLyrEnv.XMin, pLyrEnv.YMin, pLyrEnv.XMax, pLyrEnv.YMax)
                Else
                    pEnv.Union(pLyrEnv)
                End If
            Next
            If pEnv Is Nothing Then Return Nothing

            Dim pPolygon As IPolygon = New Polygon
            Dim pPoints As IPointCollection = CType(pPolygon, IPointCollection)
            ' Corners go lower-left, upper-left, upper-right, lower-right. That is a clockwise
            ' order, which ArcObjects treats as an outer ring. Close adds the edge back to the
            ' start.
            pPoints.AddPoint(MakePoint(pEnv.XMin, pEnv.YMin))
            pPoints.AddPoint(MakePoint(pEnv.XMin, pEnv.YMax))
            pPoints.AddPoint(MakePoint(pEnv.XMax, pEnv.YMax))
            pPoints.AddPoint(MakePoint(pEnv.XMax, pEnv.YMin))
            pPolygon.Close()
            Return pPolygon
        End Function

        ''' <summary>
        ''' 缩放到指定范围
        ''' </summary>
        Public Sub SetMapExtent(ByVal pEnvelope As IEnvelope, ByVal bRefresh As Boolean)
            Me.ActiveView.Extent = pEnvelope
            ' Passing False lets callers make several changes before one redraw.
            If bRefresh Then Me.ActiveView.Refresh()
        End Sub

        ''' <summary>
        ''' 以 pCenter 为中心设置比例尺
        ''' </summary>
        Public Sub SetMapScale(ByVal dScale As Double, ByVal pCenter As IPoint)
            Dim pEnv As IEnvelope = Me.ActiveView.Extent
            ' The extent is recentred before the scale is set, so the scale change starts from a
            ' view centred on pCenter. The view is always refreshed afterwards.
            pEnv.CenterAt(pCenter)
            Me.ActiveView.Extent = pEnv
            m_Map.MapScale = dScale
            Me.ActiveView.Refresh()
        End Sub
#End Region

#Region "私有成员函数"
        Private Function MakePoint(ByVal x As Double, ByVal y As Double) As IPoint
            Dim pPoint As IPoint = New Point
            pPoint.PutCoords(x, y)
            Return pPoint
        End Function
#End Region

    End Class
End Namespace
