' Stand-in for the GIS engine (ESRI.ArcGIS.Geodatabase): in-memory feature classes, features,
' fields and cursors, enough for the print module and for a sample map built in code.
Imports System.Collections.Generic
Imports System.Drawing
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Interface IField
        ReadOnly Property Name() As String
        ReadOnly Property AliasName() As String
        ReadOnly Property Type() As esriFieldType
    End Interface

    Public Class Field
        Implements IField

        Private m_Name As String, m_Alias As String, m_Type As esriFieldType

        Public Sub New(ByVal name As String, Optional ByVal aliasName As String = Nothing, Optional ByVal type As esriFieldType = esriFieldType.esriFieldTypeString)
            m_Name = name
            m_Alias = If(aliasName, name)
            m_Type = type
        End Sub

        Public ReadOnly Property Name() As String Implements IField.Name
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property AliasName() As String Implements IField.AliasName
            Get
                Return m_Alias
            End Get
        End Property

        Public ReadOnly Property Type() As esriFieldType Implements IField.Type
            Get
                Return m_Type
            End Get
        End Property
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount() As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
        Function FindFieldByAliasName(ByVal Name As String) As Integer
    End Interface

    ''' <summary>Field lookups are case-insensitive and give -1 when the field is missing.</summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly m_List As New List(Of IField)

        Public Sub AddField(ByVal f As IField)
            m_List.Add(f)
        End Sub

        Public ReadOnly Property FieldCount() As Integer Implements IFields.FieldCount
            Get
                Return m_List.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
            Get
                Return m_List(Index)
            End Get
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            For i As Integer = 0 To m_List.Count - 1
                If String.Equals(m_List(i).Name, Name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function FindFieldByAliasName(ByVal Name As String) As Integer Implements IFields.FindFieldByAliasName
            For i As Integer = 0 To m_List.Count - 1
                If String.Equals(m_List(i).AliasName, Name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

    Public Interface IQueryFilter
        Property WhereClause() As String
    End Interface

    Public Class QueryFilter
        Implements IQueryFilter
        Private m_Where As String = ""
        Public Property WhereClause() As String Implements IQueryFilter.WhereClause
            Get
                Return m_Where
            End Get
            Set(ByVal value As String)
                m_Where = If(value, "")
            End Set
        End Property
    End Class

    Public Interface IFeature
        ReadOnly Property OID() As Integer
        Property Shape() As IGeometry
        Property Value(ByVal Index As Integer) As Object
        ReadOnly Property Fields() As IFields
        Sub Store()
        Sub Delete()
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Public Interface IFeatureDraw
        Sub Draw(ByVal drawPhase As esriDrawPhase, ByVal Display As IDisplay, ByVal Symbol As Object, ByVal symbolInstalled As Boolean, ByVal Geometry As IGeometry, ByVal DrawStyle As esriDrawStyle)
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property AliasName() As String
        ReadOnly Property ShapeType() As esriGeometryType
        ReadOnly Property Fields() As IFields
        Function FindField(ByVal Name As String) As Integer
        Function CreateFeature() As IFeature
        Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor
        Function FeatureCount(ByVal filter As IQueryFilter) As Integer
    End Interface

    ''' <summary>
    ''' An in-memory feature class. Sample use:
    ''' Dim fc As New FeatureClass("地块", esriGeometryType.esriGeometryPolygon, "NAME", "STARTTIME", "ENDTIME")
    ''' Dim f As IFeature = fc.CreateFeature() : f.Shape = polygon : f.Value(fc.FindField("NAME")) = "A" : f.Store()
    ''' </summary>
    Public Class FeatureClass
        Implements IFeatureClass

        Private ReadOnly m_Name As String
        Private ReadOnly m_ShapeType As esriGeometryType
        Private ReadOnly m_Fields As Fields
        Private ReadOnly m_Features As New List(Of Feature)
        Private m_NextOID As Integer = 1

        Public Sub New(ByVal name As String, ByVal shapeType As esriGeometryType, ByVal ParamArray fieldNames() As String)
            m_Name = name
            m_ShapeType = shapeType
            m_Fields = New Fields
            For Each n As String In fieldNames
                m_Fields.AddField(New Field(n))
            Next
        End Sub

        Public Sub New(ByVal name As String, ByVal shapeType As esriGeometryType, ByVal fields As Fields)
            m_Name = name
            m_ShapeType = shapeType
            m_Fields = If(fields, New Fields)
        End Sub

        Public ReadOnly Property AliasName() As String Implements IFeatureClass.AliasName
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property ShapeType() As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return m_ShapeType
            End Get
        End Property

        Public ReadOnly Property Fields() As IFields Implements IFeatureClass.Fields
            Get
                Return m_Fields
            End Get
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements IFeatureClass.FindField
            Return m_Fields.FindField(Name)
        End Function

        ''' <summary>The new feature joins the class when Store is called.</summary>
        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            ' Every call reuses m_NextOID, which only moves forward on Store, so two features
            ' created before either is stored get the same OID, unlike ArcGIS, which gives each
            ' created feature its own ObjectID.
            Return New Feature(Me, m_NextOID)
        End Function

        Friend Sub StoreFeature(ByVal f As Feature)
            If Not m_Features.Contains(f) Then
                m_Features.Add(f)
                m_NextOID = Math.Max(m_NextOID, f.OID + 1)
            End If
        End Sub

        Friend Sub RemoveFeature(ByVal f As Feature)
            m_Features.Remove(f)
        End Sub

        Public Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' Recycling is ignored, and the cursor hands out the stored Feature objects themselves
            ' rather than fresh copies, so an edit made through a cursor feature shows in the
            ' class even without Store, unlike ArcGIS.
            Return New FeatureCursor(SelectFeatures(If(filter Is Nothing, "", filter.WhereClause)))
        End Function

        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return SelectFeatures(If(filter Is Nothing, "", filter.WhereClause)).Count
        End Function

        ''' <summary>The stored features that pass the where clause.</summary>
        Friend Function SelectFeatures(ByVal where As String) As List(Of Feature)
            Dim result As New List(Of Feature)
            For Each f As Feature In m_Features
                If WhereClause.Matches(where, f) Then result.Add(f)
            Next
            Return result
        End Function

        Friend Function Extent() As IEnvelope
            Dim e As New Envelope
            For Each f As Feature In m_Features
                If f.Shape IsNot Nothing AndAlso Not f.Shape.IsEmpty Then e.Union(f.Shape.Envelope)
            Next
            Return e
        End Function
    End Class

    Public Class Feature
        Implements IFeature, IFeatureDraw

        Private ReadOnly m_Class As FeatureClass
        Private ReadOnly m_OID As Integer
        Private m_Shape As IGeometry
        Private ReadOnly m_Values As Object()

        Friend Sub New(ByVal owner As FeatureClass, ByVal oid As Integer)
            m_Class = owner
            m_OID = oid
            ReDim m_Values(Math.Max(0, owner.Fields.FieldCount - 1))
            For i As Integer = 0 To m_Values.Length - 1
                m_Values(i) = DBNull.Value
            Next
        End Sub

        Public ReadOnly Property OID() As Integer Implements IFeature.OID
            Get
                Return m_OID
            End Get
        End Property

        Public Property Shape() As IGeometry Implements IFeature.Shape
            Get
                Return m_Shape
            End Get
            Set(ByVal value As IGeometry)
                m_Shape = value
            End Set
        End Property

        Public Property Value(ByVal Index As Integer) As Object Implements IFeature.Value
            Get
                Return m_Values(Index)
            End Get
            Set(ByVal value As Object)
                m_Values(Index) = If(value, DBNull.Value)
            End Set
        End Property

        Public ReadOnly Property Fields() As IFields Implements IFeature.Fields
            Get
                Return m_Class.Fields
            End Get
        End Property

        Public Sub Store() Implements IFeature.Store
            m_Class.StoreFeature(Me)
        End Sub

        Public Sub Delete() Implements IFeature.Delete
            m_Class.RemoveFeature(Me)
        End Sub

        ''' <summary>Draws the given geometry (or the shape) on the display's surface in the default feature colours.</summary>
        Public Sub Draw(ByVal drawPhase As esriDrawPhase, ByVal Display As IDisplay, ByVal Symbol As Object, ByVal symbolInstalled As Boolean, ByVal Geometry As IGeometry, ByVal DrawStyle As esriDrawStyle) Implements IFeatureDraw.Draw
            Dim sd As ScreenDisplay = TryCast(Display, ScreenDisplay)
            If sd Is Nothing OrElse sd.Surface Is Nothing Then Exit Sub
            ' Symbol and symbolInstalled are ignored, and every shape is drawn in fixed fill and
            ' outline colours, whereas ArcGIS draws with the symbol that is passed in.
            Painter.DrawGeometry(sd.Surface, sd.Transformation, If(Geometry, m_Shape), Color.FromArgb(255, 230, 230, 200), Color.Black, sd.Transformation.PointsToPixels(0.4), DrawStyle = esriDrawStyle.esriDSHollow)
        End Sub
    End Class

    Friend Class FeatureCursor
        Implements IFeatureCursor

        Private ReadOnly m_List As List(Of Feature)
        Private m_Index As Integer

        Public Sub New(ByVal list As List(Of Feature))
            m_List = list
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_Index >= m_List.Count Then Return Nothing
            m_Index += 1
            Return m_List(m_Index - 1)
        End Function
    End Class

    ''' <summary>
    ''' Evaluates the where clauses used here: comparisons "FIELD op value" (op one of = &lt;&gt; &lt; &lt;= &gt; &gt;=,
    ''' value 'quoted' or a number) joined by AND. Quoted values compare as ordinal strings.
    ''' An empty clause matches every feature.
    ''' </summary>
    Friend Module WhereClause
        Private ReadOnly m_Pattern As New System.Text.RegularExpressions.Regex("^\s*\[?(\w+)\]?\s*(<=|>=|<>|=|<|>)\s*('(?:[^']|'')*'|[-+]?[0-9.]+)\s*$")

        Public Function Matches(ByVal where As String, ByVal f As IFeature) As Boolean
            If String.IsNullOrEmpty(where) OrElse where.Trim() = "" Then Return True
            ' Only comparisons joined by AND are understood, and anything else throws
            ' ArgumentException, whereas a geodatabase accepts fuller SQL such as OR, LIKE, IN or
            ' IS NULL.
            For Each part As String In System.Text.RegularExpressions.Regex.Split(where, "\s+AND\s+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim m As System.Text.RegularExpressions.Match = m_Pattern.Match(part)
                If Not m.Success Then Throw New ArgumentException("Unsupported where clause: " & part)
                Dim idx As Integer = f.Fields.FindField(m.Groups(1).Value)
                If idx < 0 Then Throw New ArgumentException("Field not found: " & m.Groups(1).Value)
                Dim v As Object = f.Value(idx)
                If v Is Nothing OrElse v Is DBNull.Value Then Return False
                Dim lit As String = m.Groups(3).Value
                Dim c As Integer
                If lit.StartsWith("'") Then
                    ' Quoted values compare as ordinal, case-sensitive text, so the clause NAME <
                    ' 'b' matches "B" but not "a".
                    c = String.CompareOrdinal(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture), lit.Substring(1, lit.Length - 2).Replace("''", "'"))
                Else
                    c = Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture).CompareTo(Double.Parse(lit, Globalization.CultureInfo.InvariantCulture))
                End If
                Dim ok As Boolean
                Select Case m.Groups(2).Value
                    Case "=" : ok = c = 0
                    Case "<>" : ok = c <> 0
                    Case "<" : ok = c < 0
                    Case "<=" : ok = c <= 0
                    Case ">" : ok = c > 0
                    Case Else : ok = c >= 0
                End Select
                If Not ok Then Return False
            Next
            Return True
        End Function
    End Module

End Namespace
