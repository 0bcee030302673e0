' Stand-in for the GIS engine: the template/map document file format of this stand-in (.mxt/.mxd).
' A small XML file holding the page and its elements; map layers are not stored (the application
' supplies them at run time). Written for the stand-in, not the engine's own format.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Xml
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    ''' <summary>
    ''' Format (numbers invariant, page units, y up from the page's lower-left corner):
    ''' &lt;PageLayoutDocument version="1"&gt;
    '''   &lt;Page units="esriCentimeters" form="esriPageFormA4" orientation="1" width="21" height="29.7" mapping="esriPageMappingCrop"/&gt;
    '''   &lt;MapFrame xmin= ymin= xmax= ymax= name="Layers" referenceScale="0" mapUnits="esriMeters"/&gt;
    '''   &lt;Text x= y= size="12" font="宋体" color="#000000" bold= italic= underline= align="esriTHACenter" valign="esriTVACenter" spacing="0" leading="0" angle="0"&gt;text&lt;/Text&gt;
    '''   &lt;Rectangle xmin= ymin= xmax= ymax= outline="#000000" width="1" fill=""/&gt;
    '''   &lt;Polygon outline= width= fill=&gt;x y, x y, x y; next ring&lt;/Polygon&gt;
    '''   &lt;Legend xmin= ymin= xmax= ymax= name="图例"/&gt;  (belongs to the first map frame)
    '''   &lt;Group&gt;...elements...&lt;/Group&gt;
    ''' &lt;/PageLayoutDocument&gt;
    ''' </summary>
    Friend Module MxFile
        Public Const RootName As String = "PageLayoutDocument"
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>The path as given if it exists, else with backslashes as directory separators.</summary>
        Public Function Resolve(ByVal path As String) As String
            If String.IsNullOrEmpty(path) OrElse IO.Path.DirectorySeparatorChar = "\"c Then Return path
            If IO.File.Exists(path) Then Return path
            Dim alt As String = path.Replace("\"c, IO.Path.DirectorySeparatorChar)
            If IO.File.Exists(alt) Then Return alt
            Dim dir As String = IO.Path.GetDirectoryName(alt)
            If Not String.IsNullOrEmpty(dir) AndAlso IO.Directory.Exists(dir) Then Return alt
            Return path
        End Function

        ''' <summary>True when the file exists and is a document of this format.</summary>
        Public Function Check(ByVal path As String) As Boolean
            Try
                Dim p As String = Resolve(path)
                If Not IO.File.Exists(p) Then Return False
                Using r As XmlReader = XmlReader.Create(p)
                    r.MoveToContent()
                    Return r.NodeType = XmlNodeType.Element AndAlso r.LocalName = RootName
                End Using
            Catch ex As XmlException
                Return False
            End Try
        End Function

        Public Function Read(ByVal path As String) As PageLayout
            Dim p As String = Resolve(path)
            If Not IO.File.Exists(p) Then Throw New IO.FileNotFoundException("Map document not found", path)
            Dim doc As New XmlDocument
            doc.Load(p)
            If doc.DocumentElement Is Nothing OrElse doc.DocumentElement.Name <> RootName Then Throw New FormatException("Not a map document: " & path)
            Dim layout As New PageLayout
            Dim firstFrame As MapFrame = Nothing
            Dim pageNode As XmlElement = TryCast(doc.DocumentElement.SelectSingleNode("Page"), XmlElement)
            If pageNode IsNot Nothing Then
                Dim pg As Page = layout.PageObject
                pg.Units = ParseEnum(Of esriUnits)(pageNode, "units", esriUnits.esriCentimeters)
                Dim form As esriPageFormID = ParseEnum(Of esriPageFormID)(pageNode, "form", esriPageFormID.esriPageFormA4)
                If form = esriPageFormID.esriPageFormCUSTOM Then
                    pg.PutCustomSize(Num(pageNode, "width", 21), Num(pageNode, "height", 29.7))
                Else
                    pg.FormID = form
                End If
                pg.Orientation = CShort(Num(pageNode, "orientation", 1))
                pg.PageToPrinterMapping = ParseEnum(Of esriPageToPrinterMapping)(pageNode, "mapping", esriPageToPrinterMapping.esriPageMappingCrop)
            End If
            Dim legends As New List(Of MapSurroundFrame)
            For Each n As XmlNode In doc.DocumentElement.ChildNodes
                Dim x As XmlElement = TryCast(n, XmlElement)
                If x Is Nothing OrElse x.Name = "Page" Then Continue For
                Dim el As IElement = ReadElement(x, legends)
                If el Is Nothing Then Continue For
                If firstFrame Is Nothing AndAlso TypeOf el Is MapFrame Then firstFrame = CType(el, MapFrame)
                layout.AddElement(el, 0)
            Next
            If firstFrame IsNot Nothing Then
                For Each lf As MapSurroundFrame In legends
                    ' Every legend is tied to the first map frame read, even when the layout holds
                    ' several frames. The engine's map document keeps each surround bound to its
                    ' own frame.
                    lf.MapFrame = firstFrame
                Next
            End If
            layout.FitToFrame()
            Return layout
        End Function

        Private Function ReadElement(ByVal x As XmlElement, ByVal legends As List(Of MapSurroundFrame)) As IElement
            Select Case x.Name
                Case "MapFrame"
                    Dim f As New MapFrame
                    f.Geometry = Env(x)
                    Dim m As New Map
                    m.Name = Attr(x, "name", "Layers")
                    m.ReferenceScale = Num(x, "referenceScale", 0)
                    m.MapUnits = ParseEnum(Of esriUnits)(x, "mapUnits", esriUnits.esriMeters)
                    f.Map = m
                    Return f
                Case "Text"
                    Dim t As New TextElement
                    Dim p As New Point
                    p.PutCoords(Num(x, "x", 0), Num(x, "y", 0))
                    t.Geometry = p
                    t.Text = x.InnerText
                    Dim s As New TextSymbol
                    s.Size = Num(x, "size", 10)
                    s.FontName = Attr(x, "font", s.FontName)
                    s.Color = RgbColor.FromColor(ParseColor(Attr(x, "color", "#000000")).Value)
                    s.Bold = Attr(x, "bold", "false") = "true"
                    s.Italic = Attr(x, "italic", "false") = "true"
                    s.Underline = Attr(x, "underline", "false") = "true"
                    s.HorizontalAlignment = ParseEnum(Of esriTextHorizontalAlignment)(x, "align", esriTextHorizontalAlignment.esriTHACenter)
                    s.VerticalAlignment = ParseEnum(Of esriTextVerticalAlignment)(x, "valign", esriTextVerticalAlignment.esriTVACenter)
                    s.CharacterSpacing = Num(x, "spacing", 0)
                    s.Leading = Num(x, "leading", 0)
                    s.Angle = Num(x, "angle", 0)
                    t.Symbol = s
                    t.ScaleText = Attr(x, "scaleText", "false") = "true"
                    Return t
                Case "Rectangle", "Polygon"
                    Dim pe As New PolygonElement
                    If x.Name = "Rectangle" Then
                        pe.Geometry = Env(x)
                    Else
                        Dim poly As New Polygon
                        For Each ring As String In x.InnerText.Split(";"c)
                            Dim pts As New List(Of XY)
                            For Each pair As String In ring.Split(","c)
                                Dim v() As String = pair.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                If v.Length = 2 Then pts.Add(New XY(Double.Parse(v(0), Inv), Double.Parse(v(1), Inv)))
                            Next
                            If pts.Count >= 3 Then poly.AddRing(pts)
                        Next
                        pe.Geometry = poly
                    End If
                    pe.OutlineColor = RgbColor.FromColor(ParseColor(Attr(x, "outline", "#000000")).Value)
                    pe.OutlineWidth = Num(x, "width", 1)
                    Dim fill As Drawing.Color? = ParseColor(Attr(x, "fill", ""))
                    pe.FillColor = If(fill.HasValue, RgbColor.FromColor(fill.Value), Nothing)
                    Return pe
                Case "Legend"
                    Dim lf As New MapSurroundFrame
                    Dim lg As New Legend
                    lg.Name = Attr(x, "name", "Legend")
                    lf.MapSurround = lg
                    lf.Geometry = Env(x)
                    legends.Add(lf)
                    Return lf
                Case "Group"
                    Dim grp As New GroupElement
                    For Each n As XmlNode In x.ChildNodes
                        If TypeOf n Is XmlElement Then
                            Dim c As IElement = ReadElement(CType(n, XmlElement), legends)
                            If c IsNot Nothing Then grp.AddElement(c)
                        End If
                    Next
                    Return grp
            End Select
            Return Nothing
        End Function

        Public Sub Write(ByVal path As String, ByVal layout As PageLayout)
            Dim doc As New XmlDocument
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            Dim root As XmlElement = doc.CreateElement(RootName)
            root.SetAttribute("version", "1")
            doc.AppendChild(root)
            Dim pg As Page = layout.PageObject
            Dim pn As XmlElement = doc.CreateElement("Page")
            Dim w As Double, h As Double
            pg.QuerySize(w, h)
            pn.SetAttribute("units", pg.Units.ToString())
            pn.SetAttribute("form", pg.FormID.ToString())
            pn.SetAttribute("orientation", pg.Orientation.ToString(Inv))
            pn.SetAttribute("width", w.ToString("R", Inv))
            pn.SetAttribute("height", h.ToString("R", Inv))
            pn.SetAttribute("mapping", pg.PageToPrinterMapping.ToString())
            root.AppendChild(pn)
            For Each e As IElement In layout.Elements
                Dim x As XmlElement = WriteElement(doc, e)
                If x IsNot Nothing Then root.AppendChild(x)
            Next
            Dim settings As New XmlWriterSettings
            settings.Indent = True
            settings.Encoding = New Text.UTF8Encoding(False)
            Using wr As XmlWriter = XmlWriter.Create(Resolve(path), settings)
                doc.Save(wr)
            End Using
        End Sub

        Private Function WriteElement(ByVal doc As XmlDocument, ByVal e As IElement) As XmlElement
            Dim x As XmlElement
            If TypeOf e Is MapFrame Then
                x = doc.CreateElement("MapFrame")
                PutEnv(x, e.Geometry)
                Dim m As IMap = CType(e, MapFrame).Map
                If m IsNot Nothing Then
                    x.SetAttribute("name", m.Name)
                    x.SetAttribute("referenceScale", m.ReferenceScale.ToString("R", Inv))
                    x.SetAttribute("mapUnits", m.MapUnits.ToString())
                End If
            ElseIf TypeOf e Is TextElement Then
                Dim t As TextElement = CType(e, TextElement)
                Dim s As TextSymbol = CType(t.Symbol, TextSymbol)
                x = doc.CreateElement("Text")
                Dim p As IPoint = TryCast(t.Geometry, IPoint)
                ' A text whose geometry is not a point is saved only at its envelope's lower-left
                ' corner, so it comes back from Read as point text. The engine's document keeps
                ' the element's full geometry.
                If p Is Nothing AndAlso t.Geometry IsNot Nothing Then p = t.Geometry.Envelope.LowerLeft
                If p IsNot Nothing Then
                    x.SetAttribute("x", p.X.ToString("R", Inv))
                    x.SetAttribute("y", p.Y.ToString("R", Inv))
                End If
                x.SetAttribute("size", s.Size.ToString("R", Inv))
                x.SetAttribute("font", s.FontName)
                x.SetAttribute("color", ColorText(s.Color))
                x.SetAttribute("bold", If(s.Bold, "true", "false"))
                x.SetAttribute("italic", If(s.Italic, "true", "false"))
                x.SetAttribute("underline", If(s.Underline, "true", "false"))
                x.SetAttribute("align", s.HorizontalAlignment.ToString())
                x.SetAttribute("valign", s.VerticalAlignment.ToString())
                x.SetAttribute("spacing", s.CharacterSpacing.ToString("R", Inv))
                x.SetAttribute("leading", s.Leading.ToString("R", Inv))
                x.SetAttribute("angle", s.Angle.ToString("R", Inv))
                x.SetAttribute("scaleText", If(t.ScaleText, "true", "false"))
                x.InnerText = t.Text
            ElseIf TypeOf e Is PolygonElement Then
                Dim pe As PolygonElement = CType(e, PolygonElement)
                If TypeOf pe.Geometry Is IEnvelope Then
                    x = doc.CreateElement("Rectangle")
                    PutEnv(x, pe.Geometry)
                Else
                    x = doc.CreateElement("Polygon")
                    Dim poly As Polygon = Polygon.AsPolygon(pe.Geometry)
                    Dim rings As New List(Of String)
                    If poly IsNot Nothing Then
                        For Each r As List(Of XY) In poly.Rings
                            Dim pts As New List(Of String)
                            For Each v As XY In r
                                pts.Add(v.X.ToString("R", Inv) & " " & v.Y.ToString("R", Inv))
                            Next
                            rings.Add(String.Join(", ", pts.ToArray()))
                        Next
                    End If
                    x.InnerText = String.Join("; ", rings.ToArray())
                End If
                x.SetAttribute("outline", ColorText(pe.OutlineColor))
                x.SetAttribute("width", pe.OutlineWidth.ToString("R", Inv))
                x.SetAttribute("fill", If(pe.FillColor Is Nothing, "", ColorText(pe.FillColor)))
            ElseIf TypeOf e Is MapSurroundFrame Then
                ' Every MapSurroundFrame is written as a Legend with only its frame and name. A
                ' scale bar or north arrow therefore comes back from Read as a legend, and legend
                ' items and styles are not kept. The engine's map document stores each surround
                ' with its own settings.
                x = doc.CreateElement("Legend")
                PutEnv(x, e.Geometry)
                Dim s As IMapSurround = CType(e, MapSurroundFrame).MapSurround
                x.SetAttribute("name", If(s Is Nothing, "", s.Name))
            ElseIf TypeOf e Is GroupElement Then
                x = doc.CreateElement("Group")
                For Each m As IElement In CType(e, GroupElement).Members
                    Dim c As XmlElement = WriteElement(doc, m)
                    If c IsNot Nothing Then x.AppendChild(c)
                Next
            Else
                ' Element types other than these five are left out of the saved file, while the
                ' engine's map document keeps every element on the page.
                Return Nothing
            End If
            Return x
        End Function

        Private Function Attr(ByVal x As XmlElement, ByVal name As String, ByVal def As String) As String
            Return If(x.HasAttribute(name), x.GetAttribute(name), def)
        End Function

        Private Function Num(ByVal x As XmlElement, ByVal name As String, ByVal def As Double) As Double
            Dim v As String = Attr(x, name, "")
            If v = "" Then Return def
            Return Double.Parse(v, Inv)
        End Function

        Private Function ParseEnum(Of T As Structure)(ByVal x As XmlElement, ByVal name As String, ByVal def As T) As T
            Dim v As String = Attr(x, name, "")
            If v = "" Then Return def
            Return CType([Enum].Parse(GetType(T), v, True), T)
        End Function

        Private Function Env(ByVal x As XmlElement) As IEnvelope
            Dim e As New Envelope
            e.PutCoords(Num(x, "xmin", 0), Num(x, "ymin", 0), Num(x, "xmax", 0), Num(x, "ymax", 0))
            Return e
        End Function

        Private Sub PutEnv(ByVal x As XmlElement, ByVal g As IGeometry)
            If g Is Nothing OrElse g.IsEmpty Then Exit Sub
            Dim e As IEnvelope = g.Envelope
            x.SetAttribute("xmin", e.XMin.ToString("R", Inv))
            x.SetAttribute("ymin", e.YMin.ToString("R", Inv))
            x.SetAttribute("xmax", e.XMax.ToString("R", Inv))
            x.SetAttribute("ymax", e.YMax.ToString("R", Inv))
        End Sub

        Private Function ParseColor(ByVal v As String) As Drawing.Color?
            If String.IsNullOrEmpty(v) Then Return Nothing
            Return Drawing.ColorTranslator.FromHtml(v)
        End Function

        Private Function ColorText(ByVal c As IColor) As String
            Dim k As Drawing.Color = RgbColor.ToColor(c, Drawing.Color.Black)
            Return String.Format("#{0:X2}{1:X2}{2:X2}", k.R, k.G, k.B)
        End Function
    End Module

End Namespace
