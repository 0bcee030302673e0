' Starts the program by building an in-memory sample map and opening FrmPrintView on it.
' CreateSampleMap creates a polygon feature class with NAME, STARTTIME and ENDTIME fields and adds
' six parcels through AddParcel. It then wraps the class in a layer and a map sized to that layer
' and sets the print region. MakeRectangle builds every rectangle involved.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports MapCore

Namespace Print
''' <summary>
''' 程序入口：建立主地图（示例地块图层）并定义打印范围，然后打开打印视图。
''' </summary>
Public Module StartUp

    ''' <summary>
    ''' Windows Forms dialogs and COM-based controls need a single-threaded apartment on the UI
    ''' thread.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New FrmPrintView(CreateSampleMap()))
    End Sub

    ''' <summary>
    ''' 示例主地图：一个地块图层，六个 100 米 × 80 米的地块（3 × 2 排列，坐标单位米），其中一个已于 2010 年注销
    ''' （ENDTIME 早于显示时间，打印时被时间过滤掉）；打印范围是地块中部的一个矩形。
    ''' </summary>
    Public Function CreateSampleMap() As BRAVEVAN_Map
        Dim pFeatureClass As New FeatureClass("地块", esriGeometryType.esriGeometryPolygon, "NAME", "STARTTIME", "ENDTIME")
        Dim iRow, iCol As Integer
        For iRow = 0 To 1
            For iCol = 0 To 2
                ' Numbering runs row by row, so iRow = 1, iCol = 2 is parcel 6 at x 1200–1300, y
                ' 1080–1160. Only that parcel gets the earlier ENDTIME.
                AddParcel(pFeatureClass, "地块" & (iRow * 3 + iCol + 1).ToString, _
                          1000 + iCol * 100, 1000 + iRow * 80, 1100 + iCol * 100, 1080 + iRow * 80, _
                          If(iRow = 1 AndAlso iCol = 2, "2010-06-30 00:00:00", "9999-12-31 00:00:00"))
            Next
        Next

        Dim pFeatureLayer As IFeatureLayer = New FeatureLayer
        pFeatureLayer.FeatureClass = pFeatureClass
        pFeatureLayer.Name = "地块"
        Dim pMap As IMap = New Map
        pMap.Name = "示例地图"
        pMap.AddLayer(pFeatureLayer)
        ' The view starts on the layer's extent, x 1000–1300 and y 1000–1160, so all six parcels
        ' are visible.
        CType(pMap, IActiveView).Extent = pFeatureLayer.AreaOfInterest

        Dim map As New BRAVEVAN_Map(pMap)
        ' This rectangle cuts across all six parcels. It covers only part of each one, for example
        ' x 1030–1100 of the first column.
        map.DefinedRegion = MakeRectangle(1030, 1020, 1270, 1140)
        Return map
    End Function

    Private Sub AddParcel(ByVal pFeatureClass As IFeatureClass, ByVal strName As String, ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double, ByVal strEndTime As String)
        Dim pFeature As IFeature = pFeatureClass.CreateFeature()
        pFeature.Shape = MakeRectangle(xMin, yMin, xMax, yMax)
        pFeature.Value(pFeatureClass.FindField("NAME")) = strName
        pFeature.Value(pFeatureClass.FindField("STARTTIME")) = "2000-01-01 00:00:00"
        pFeature.Value(pFeatureClass.FindField("ENDTIME")) = strEndTime
        ' Store commits the feature together with the values set above.
        pFeature.Store()
    End Sub

    Private Function MakeRectangle(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double) As IPolygon
        Dim pPolygon As IPolygon = New Polygon
        Dim pPoints As IPointCollection = CType(pPolygon, IPointCollection)
        ' The corners are in the same clockwise order as in BRAVEVAN_Map.GetLyrPolygon.
        Dim x() As Double = {xMin, xMin, xMax, xMax}
        Dim y() As Double = {yMin, yMax, yMax, yMin}
        For i As Integer = 0 To 3
            Dim pPoint As IPoint = New Point
            pPoint.PutCoords(x(i), y(i))
            pPoints.AddPoint(pPoint)
        Next
        pPolygon.Close()
        Return pPolygon
    End Function

End Module
End Namespace
