Namespace MapCore
    ''' <summary>
    ''' 图层类型：矢量要素图层，其余图层为 UnknownLayer。
    ''' </summary>
    Public Enum BRAVEVAN_EnumLayerType
        UnknownLayer = 0
        FeatureLayer = 1
    End Enum
End Namespace
