' Runs the map printing workflow. It loads .mxt or .mxd documents into a page layout control,
' copies the main map into the layout's map frame, fills placeholder text elements, and sends the
' layout to a printer or a JPEG file. The shared state is m_MapDocument, the document behind the
' layout shown in m_PrintMap; the template open, new, save and save-as routines all read it or
' replace it. PrintView is the main entry: it needs a print region defined on the main map, asks
' for a scale and template through dialogs, replaces placeholder texts, then has PrintByReplace
' copy and clip the map. Print, ExportToJPG and FinishPrintView work on whatever layout the
' control holds at the time they are called.
Imports System

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Output

Imports ComnLib
Imports MapCore


Namespace Print
	''' <summary>
	''' Ties one main map wrapper to one page layout control; every layout change goes through
	''' m_PrintMap, and every save goes through m_MapDocument.
	''' </summary>
	Public Class BRAVEVAN_PrintMgr

#Region " 成员变量 "

		Private Const FrameGardenWidth As Double = 1.524
		Private Const FrameWidth As Double = 8.636
		Private Const LineGap As Double = 0.508
		Private Const Section1Width As Double = 1.524
		Private Const Section2Width As Double = 2.54
		Private Const Section3Width As Double = 2.032
		Private m_Envelope As ESRI.ArcGIS.Geometry.IEnvelope
        ''' <summary>
        ''' Created on the first PrintSetup call and then reused, so the printer setup form is built
        ''' only once per manager and keeps its last choices.
        ''' </summary>
        Private m_frmPrintSetup As frmPrintSetup
        Private m_LineCount As Integer
        ''' <summary>
        ''' Main map that supplies the print region, the scale, the layers to copy and the time
        ''' filter.
        ''' </summary>
        Private m_Map As BRAVEVAN_Map
		''' <summary>
		''' Document whose contents are saved as the template; OpenTemplate(path), NewTemplate and
		''' SaveAsTemplate create it only when it is Nothing and otherwise reuse it.
		''' </summary>
		Private m_MapDocument As ESRI.ArcGIS.Carto.IMapDocument
		''' <summary>
		''' Layout control that is displayed, printed and exported; its PageLayout is replaced
		''' whenever a template or document is opened.
		''' </summary>
		Private m_PrintMap As AxPageLayoutControl
		''' <summary>
		''' Cast of the layout frame's map, set together with m_PrintMapContent by PrintByReplace.
		''' </summary>
		Private m_PrintMapActiveView As IActiveView
		''' <summary>
		''' Stays Nothing until PrintByReplace has copied the main map into the layout's map frame.
		''' </summary>
		Private m_PrintMapContent As ESRI.ArcGIS.Carto.IMap
		Private pGrpEle As IGroupElement

		''' <summary>
		''' Only the five-argument constructor changes this from NoPrint; PrintView(bType, dScale)
		''' passes it on to OpenDefaultTemplate.
		''' </summary>
		Private m_PrintType As BRAVEVAN_EnumPrintType = BRAVEVAN_EnumPrintType.NoPrint
		''' <summary>
		''' Bare template file name without extension, looked up under Templates\General; it stays
		''' "default" unless the five-argument constructor sets it.
		''' </summary>
		Private m_TemplateName As String = "default"
#End Region

#Region " 构造函数 "
        ''' <summary>
        ''' 构造函数：打开默认模板
        ''' </summary>
        ''' <param name="map"></param>
        ''' <param name="printmap"></param>
        Public Sub New(ByVal map As BRAVEVAN_Map, ByRef printmap As AxPageLayoutControl)
            ' The default template is loaded at once; if the file fails CheckMxFile, OpenTemplate
            ' shows a message and the control keeps its current layout.
            m_Map = map
            m_PrintMap = printmap
            ' Path is built from the application folder, so default.mxt must sit in a Templates
            ' subfolder next to the executable.
            OpenTemplate(Application.StartupPath & "\Templates\default.mxt")
        End Sub

        ''' <summary>
        ''' 构造函数：指定打印类型、模板名称和范围
        ''' </summary>
        ''' <param name="strType"></param>
        ''' <param name="map"></param>
        ''' <param name="printmap"></param>
        ''' <param name="strTempName"></param>
        ''' <param name="pEnvelope"></param>
        Public Sub New(ByVal strType As BRAVEVAN_EnumPrintType, ByVal map As BRAVEVAN_Map, ByRef printmap As AxPageLayoutControl, ByVal strTempName As String, ByVal pEnvelope As IEnvelope)
            ' No template is loaded here; the control keeps its current layout until OpenTemplate,
            ' OpenDefaultTemplate or NewTemplate is called.
            m_Map = map
            m_PrintMap = printmap
            m_PrintType = strType
            m_Envelope = pEnvelope
            ' Used later by OpenDefaultTemplate to build the path Templates\General\<name>.mxt.
            m_TemplateName = strTempName
        End Sub
#End Region

#Region " 属性定义 "
		''' <summary>
		'''属性：打印时的副地图
		''' </summary>
		Public Property PrintMapContent() As ESRI.ArcGIS.Carto.IMap
			Get
				' Nothing until PrintByReplace has run.
				Return Me.m_PrintMapContent
			End Get
			Set(ByVal Value As ESRI.ArcGIS.Carto.IMap)
				Me.m_PrintMapContent = Value
			End Set
        End Property

        ''' <summary>
        ''' mapdocument
        ''' </summary>
        Public Property MapDocument() As IMapDocument
            Get
                Return Me.m_MapDocument
            End Get
            Set(ByVal Value As IMapDocument)
                ' Setting this does not change the layout shown in m_PrintMap, so a later
                ' SaveTemplate writes this document even if it is not the one displayed.
                Me.m_MapDocument = Value
            End Set
        End Property

#End Region

#Region "私有成员函数"

        ''' <summary>
        ''' 添加标注符号
        ''' </summary>
        ''' <param name="pGeometry"></param>
        ''' <param name="pTextSymbol"></param>
        Private Sub AddAnnoElement(ByVal pGeometry As IGeometry, ByVal pTextSymbol As IFormattedTextSymbol)
            Dim pPoint As IPoint
            pPoint = New Point
            Dim pElement1 As IElement
            Try
                Dim pTextElement As ITextElement
                pTextElement = New TextElement
                pElement1 = pTextElement
                pTextElement.Text = pTextSymbol.Text
                pTextElement.ScaleText = True
                pPoint = pGeometry
                pTextElement.Symbol = pTextSymbol
                pElement1.Geometry = pPoint
                Dim pActiveview As IActiveView
                pActiveview = m_Map.ActiveView
                Dim pGraphicsContainer As IGraphicsContainer
                pGraphicsContainer = pActiveview
                pElement1.Draw(pActiveview.ScreenDisplay, New CancelTracker)
                pGraphicsContainer.AddElement(pElement1, Nothing)
            Catch ex As Exception
                MessageBox.Show("位于函数AddAnnoElement" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End Sub

        ''' <summary>
        ''' 添加图例
        ''' </summary>
        Public Sub AddLegend()
            Dim pID As New UID
            Dim pEnv As IEnvelope
            pEnv = New Envelope
            ' Fixed page-unit box: lower-left corner (1, 1), upper-right (2.3, 3.3), so the legend
            ' is 1.3 wide and 2.3 tall on the page.
            pEnv.PutCoords(1, 1, 2.3, 3.3)
            pID.Value = "esriCarto.Legend"
            Dim pMapSurround As IMapSurround
            ' CreateSurround ties the legend to the last map frame found in the layout, adds it to
            ' the page and names it "图例"; the returned surround is not used further.
            pMapSurround = CreateSurround(pID, pEnv, "图例", m_PrintMap.PageLayout)
            m_PrintMap.Refresh()
        End Sub

        ''' <summary>
        ''' 计算两点之间的长度（两坐标没有带量纲）
        ''' </summary>
        ''' <param name="point1"></param>
        ''' <param name="point2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CalPointLength(ByVal point1 As IPoint, ByVal point2 As IPoint) As Double
            CalPointLength = 0
            Try
                If point1 Is Nothing = False And point2 Is Nothing = False Then
                    CalPointLength = Math.Sqrt((point1.X - point2.X) ^ 2 + (point1.Y - point2.Y) ^ 2)
                Else
                    CalPointLength = 0
                End If
            Catch ex As Exception
                MessageBox.Show("位于函数：CalPointLength" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Function
        ''' <summary>
        ''' 布局视图还原默认模板
        ''' </summary>
        Public Sub CloseTemplate()
            ' Reloads default.mxt into the existing document object, so a later SaveTemplate would
            ' write to default.mxt.
            OpenTemplate(Application.StartupPath + "\Templates\default.mxt")
        End Sub

        ''' <summary>
        ''' 复制地图
        ''' </summary>
        Private Sub CopyAndOverwriteMap(ByVal fromMap As ESRI.ArcGIS.Carto.IMap, ByVal toMap As ESRI.ArcGIS.Carto.IMap)
            Try
                Dim oCopy As IObjectCopy
                ' Copy makes a deep copy of the source map; Overwrite then writes that copy's
                ' contents into the target object in place. Because of this, references to the
                ' frame's map stay valid and show the copied layers.
                oCopy = New ObjectCopy
                Dim fromObject As Object
                Dim copyObject As Object
                Dim toObject As Object
                fromObject = fromMap
                copyObject = oCopy.Copy(fromObject)
                toObject = toMap
                oCopy.Overwrite(copyObject, toObject)
            Catch ex As Exception
                ' Errors are shown rather than rethrown, so PrintByReplace carries on with
                ' whatever the frame map held before.
                MessageBox.Show("位于函数：CopyAndOverriteMap" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' 依照范围添加地图整饰要素
        ''' </summary>
        ''' <param name="pID"></param>
        ''' <param name="pEnv"></param>
        ''' <param name="strName"></param>
        ''' <param name="pPageLayout"></param>
        ''' <returns></returns>
        Private Function CreateSurround(ByVal pID As UID, ByVal pEnv As IEnvelope, ByVal strName As String, ByVal pPageLayout As IPageLayout) As IMapSurround
            ' Finds the map frame to attach the surround to by scanning every layout element and
            ' keeping the last IMapFrame it meets. With no frame in the layout, it builds a frame
            ' over a new empty Map that is not added to the page.
            Dim pMapFrame As IMapFrame
            Dim pElement As IElement = Nothing
            Dim pActiveview As IActiveView
            pActiveview = CType(m_PrintMap.PageLayout, IActiveView)
            Dim pGra As IGraphicsContainerSelect
            pGra = CType(m_PrintMap.GraphicsContainer, IGraphicsContainerSelect)
            ' Selecting all is only used to enumerate the elements; nothing clears the selection
            ' afterwards, so every layout element stays selected.
            pGra.SelectAllElements()
            Dim pEnumEle As IEnumElement
            pEnumEle = pGra.SelectedElements
            pEnumEle.Reset()
            Dim pEle As IElement
            pEle = pEnumEle.Next
            While pEle Is Nothing = False
                If (TypeOf pEle Is IMapFrame) = True Then
                    pElement = pEle
                End If
                pEle = pEnumEle.Next
            End While

            ' A layout with several map frames always uses the last one in enumeration order.
            If pElement Is Nothing Then
                Dim pMmap As Map
                pMmap = New Map
                pMapFrame = New MapFrame
                pMapFrame.Map = pMmap
            Else

                pMapFrame = CType(pElement, IMapFrame)
            End If
            Dim pGra1 As IGraphicsContainer
            pGra1 = CType(pPageLayout, IGraphicsContainer)
            Dim pFrame As ESRI.ArcGIS.Carto.IMapSurroundFrame
            ' Nothing is passed as the style, so the surround frame gets the default appearance
            ' for the given UID.
            pFrame = pMapFrame.CreateSurroundFrame(pID, Nothing)
            pFrame.MapSurround.Name = strName
            Dim pMapsurr As IElement
            pMapsurr = CType(pFrame, IElement)
            pActiveview = CType(pPageLayout, IActiveView)
            ' Geometry must be set before Draw so that the frame renders at the requested page
            ' position.
            pMapsurr.Geometry = pEnv
            Dim pTracker As ESRI.ArcGIS.esriSystem.ITrackCancel
            pTracker = New ESRI.ArcGIS.Display.CancelTrackerClass
            pMapsurr.Draw(pActiveview.ScreenDisplay, pTracker)
            ' The element is added to the layout's graphics container, which makes it part of the
            ' saved and printed page.
            pGra1.AddElement(pMapsurr, 0)
            ' Returns the surround inside the frame, named from strName.
            Return pFrame.MapSurround

        End Function

        ''' <summary>
        ''' 取消标注图层的显示
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DisviewAnnoLayer()
            Try
                Dim iLoop As Integer
                Dim pLyr As IFeatureLayer
                For iLoop = 0 To m_PrintMapContent.LayerCount - 1
                    If TypeOf m_PrintMapContent.Layer(iLoop) Is IFeatureLayer = False Then
                        Continue For
                    Else
                        pLyr = CType(m_PrintMapContent.Layer(iLoop), IFeatureLayer)
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("位于函数：DisviewAnnoLayer" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        End Sub

        ''' <summary>
        ''' 绘制标注图层(输入内容标注字段，符号大小字段，旋转角度字段，标注比例尺)
        ''' </summary>
        ''' <param name="StrField"></param>
        ''' <param name="SizeField"></param>
        ''' <param name="AngleField"></param>
        ''' <param name="DataScale"></param>
        ''' <param name="pFeatureCursor"></param>
        ''' <remarks></remarks>
        Private Sub DrawAnnoLayer(ByVal StrField As String, _
                                ByVal SizeField As String, ByVal AngleField As String, _
                                ByVal DataScale As String, ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor)
            Dim pFeature As IFeature = Nothing
            Dim pElement As IElement = Nothing
            Dim pTextElement As ITextElement = Nothing
            Dim pFDraw As IFeatureDraw = Nothing
            Dim pTextSymbol As IFormattedTextSymbol
            pTextSymbol = New TextSymbol
            Dim StrText As String = ""
            Dim ps As Double = m_Map.UpdateMapScale
            Dim LabelIndex As Integer = -1
            Dim SSize As Integer = -1
            Dim Angle As Integer = -1
            Dim bFirst As Boolean = True

            pTextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
            pTextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVACenter
            If Not pFeatureCursor Is Nothing Then
                pFeature = pFeatureCursor.NextFeature
                If pFeature Is Nothing Then Exit Sub
                Select Case pFeature.Shape.GeometryType
                    Case esriGeometryType.esriGeometryPoint
                        While Not pFeature Is Nothing
                            If bFirst Then
                                LabelIndex = pFeature.Fields.FindFieldByAliasName(BRAVEVAN_ComnLib.String_GBKToUnicode(StrField))
                                If LabelIndex = -1 Then Exit Sub
                                SSize = pFeature.Fields.FindFieldByAliasName(BRAVEVAN_ComnLib.String_GBKToUnicode(SizeField))
                                Angle = pFeature.Fields.FindFieldByAliasName(BRAVEVAN_ComnLib.String_GBKToUnicode(AngleField))
                            End If
                            If pFeature.Value(LabelIndex) Is System.DBNull.Value = False Then
                                pTextSymbol.Text = BRAVEVAN_ComnLib.String_UnicodeToGBK(pFeature.Value(LabelIndex).ToString)
                                If Angle <> -1 Then
                                    pTextSymbol.Angle = Convert.ToDouble(pFeature.Value(Angle))
                                Else
                                    pTextSymbol.Angle = 0
                                End If

                                If SSize <> -1 Then
                                    pTextSymbol.Size = Convert.ToDouble(pFeature.Value(SSize)) / ps * 72000 / 25
                                Else
                                    pTextSymbol.Size = Convert.ToDouble(DataScale) / 500 / ps * 72000 / 25
                                End If

                                If pTextSymbol.Size >= 1 Then
                                    pFDraw = TryCast(pFeature, ESRI.ArcGIS.Geodatabase.IFeatureDraw)
                                    pFDraw.Draw(esriDrawPhase.esriDPGeography, m_Map.ActiveView.ScreenDisplay, Nothing, False, pFeature.Shape, esriDrawStyle.esriDSHollow)
                                    AddAnnoElement(pFeature.Shape, pTextSymbol)
                                End If
                            End If
                            pFeature = pFeatureCursor.NextFeature
                        End While

                End Select
            End If
        End Sub

        ''' <summary>
        ''' 打印标注
        ''' </summary>
        ''' <returns></returns>
        Private Function DrawPrintAnno() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' 到处jpg
        ''' </summary>
        Public Sub ExportToJPG()
            ' Renders the layout control's active view to a JPEG chosen by the user. The pixel
            ' size equals the control's export frame, so an 800 by 600 pixel frame gives an 800 by
            ' 600 image.
            Dim ar As IActiveView
            Dim resolution As Integer

            ar = m_PrintMap.ActiveView
            ' 96 dpi matches the screen rendering, so the image is not resampled.
            resolution = 96

            Dim pbounds As IEnvelope
            pbounds = New Envelope
            Dim exportRect As tagRECT
            exportRect.left = 0
            exportRect.top = 0
            exportRect.right = ar.ExportFrame.right
            exportRect.bottom = ar.ExportFrame.bottom

            ' Pixel bounds use the same rectangle as the output call, so the image covers the
            ' frame exactly.
            pbounds.PutCoords(exportRect.left, exportRect.top, exportRect.right, exportRect.bottom)
            Dim pSaveD As SaveFileDialog
            pSaveD = New SaveFileDialog
            pSaveD.Filter = "文件(.jpg)|*.jpg"
            pSaveD.ShowDialog()
            Dim strFileName As String
            strFileName = pSaveD.FileName
            ' Cancelling the dialog leaves FileName empty, and nothing is written.
            If strFileName.Equals("") Then Exit Sub

            Dim export As IExport
            export = New ExportJPEG
            export.ExportFileName = strFileName
            export.Resolution = resolution
            export.PixelBounds = pbounds

            Dim hDC As Integer
            ' StartExporting returns the device context that Output draws into. FinishExporting
            ' then writes the file and Cleanup releases the exporter; this order is required.
            hDC = export.StartExporting
            ar.Output(hDC, CInt(export.Resolution), exportRect, Nothing, Nothing)
            export.FinishExporting()
            export.Cleanup()
        End Sub

        ''' <summary>
        ''' 结束布局视图
        ''' </summary>
        Public Sub FinishPrintView()
            Try
                ' Clears the graphics of the main map's container.
                m_Map.GraphicsCon.DeleteAllElements()
                ' Deletes every element of the layout, including map frames and template text, so
                ' a template must be opened again before the next print.
                CType(m_PrintMap.PageLayout, IGraphicsContainer).DeleteAllElements()
            Catch ex As Exception
                MessageBox.Show("位于函数：FinishPrintView" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' 为符合5捡时间区间的矢量图层增加时间过滤条件
        ''' </summary>
        Private Sub LayerDefinite()
            ' Puts a time filter on main map feature layers that have both STARTTIME and ENDTIME
            ' fields. A feature is shown only when STARTTIME <= ShowTime and ENDTIME > ShowTime,
            ' so a feature whose end equals the show time is hidden.
            Dim iLoop As Integer
            Dim pLayer As ESRI.ArcGIS.Carto.ILayer
            Dim pFeatureLayer As IFeatureLayer
            Dim pLayerDef As IFeatureLayerDefinition
            Dim index1, index2 As Integer
            ' Works on the main map's layers, not the print copy; the filters therefore stay on
            ' the main map and are carried into the copy by CopyAndOverwriteMap.
            For iLoop = 0 To m_Map.Map.LayerCount - 1
                pLayer = m_Map.Map.Layer(iLoop)
                If m_Map.GetMapLayerType(pLayer) <> BRAVEVAN_EnumLayerType.FeatureLayer Then Continue For
                pFeatureLayer = pLayer
                index1 = pFeatureLayer.FeatureClass.FindField("STARTTIME")
                index2 = pFeatureLayer.FeatureClass.FindField("ENDTIME")
                ' Layers that lack either field keep their existing definition expression.
                If index1 <> -1 And index2 <> -1 Then
                    pLayerDef = pFeatureLayer
                    ' ShowTime is inserted as a quoted literal on both sides, so the comparison
                    ' follows the field type and the format ShowTime returns.
                    pLayerDef.DefinitionExpression = "STARTTIME <= '" & m_Map.ShowTime() & "' AND " & "ENDTIME > '" & m_Map.ShowTime() & "'"
                End If
            Next
        End Sub

        ''' <summary>
        ''' 布局视图重新创建文件
        ''' </summary>
        Public Sub NewTemplate()
            ' A new document object is created only when none exists; either way, default.mxt is
            ' then opened into the document and shown.
            Try
                Dim strTemplateFile As String = Application.StartupPath & "\Templates\default.mxt"
                If m_MapDocument Is Nothing Then
                    m_MapDocument = New ESRI.ArcGIS.Carto.MapDocument
                    m_MapDocument.[New](strTemplateFile)
                End If
                OpenTemplate(strTemplateFile)
            Catch ex As Exception
                MessageBox.Show("位于函数：NewTemplate" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub
        ''' <summary>
        ''' 打开打印部署时事先选择好的模板，
        ''' </summary>
        ''' <param name="type"></param>
        ''' <param name="scale"></param>
        ''' <remarks></remarks>
        Private Sub OpenDefaultTemplate(ByVal type As BRAVEVAN_EnumPrintType, ByVal scale As String)
            ' The file is chosen from m_TemplateName alone. For example, a name of A4 opens
            ' StartupPath\Templates\General\A4.mxt.
            OpenTemplate(Application.StartupPath & "\Templates\General\" & m_TemplateName & ".mxt")
        End Sub
        ''' <summary>
        ''' 打开第三方mxd文档
        ''' </summary>
        ''' <param name="sFilePath">mxd文件</param>
        ''' <remarks></remarks>
        Public Sub OpenMapDocument(ByRef sFilePath As String)
            ' Always replaces the current document, so later saves go to this .mxd. The file is
            ' opened with an empty password and not checked with CheckMxFile, so open errors reach
            ' the caller.
            m_MapDocument = New MapDocument
            m_MapDocument.Open(sFilePath, "")
            Me.m_PrintMap.PageLayout = Me.m_MapDocument.PageLayout
        End Sub
        ''' <summary>
        ''' 布局视图获取已有的模板:获取布局和地图
        ''' </summary>
        Public Sub OpenTemplate()
            ' Lets the user pick a template from a dialog. Cancelling, or OK with no selection,
            ' leaves both the layout and the document unchanged.
            Try
                Dim t As New frmPrintTemplate
                If t.ShowDialog <> DialogResult.OK OrElse t.SelectedTemplate Is Nothing Then Exit Sub
                ' Layout and document are both taken from the dialog, so a later SaveTemplate
                ' writes the template that is displayed.
                Me.m_PrintMap.PageLayout = t.SelectedTemplate
                Me.m_MapDocument = t.MapDocument()
            Catch ex As Exception
                MessageBox.Show("位于函数：OpenTemplate" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' 打开打印模板
        ''' </summary>
        ''' <param name="sFilePath"></param>
        Private Sub OpenTemplate(ByVal sFilePath As String)
            ' Reuses the existing document object if there is one, and opens the file into it.
            Try
                If Me.m_MapDocument Is Nothing Then
                    Me.m_MapDocument = New MapDocument
                End If
                ' A file that fails CheckMxFile is rejected with a message, and the layout and
                ' document are left as they were.
                If m_PrintMap.CheckMxFile(sFilePath) = False Then
                    MessageBox.Show("非法的打印模板文件！", "打开打印模板文件", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub

                End If

                m_MapDocument.Open(sFilePath, "")
                ' The control shows the layout of the document just opened, which keeps the
                ' display and later saves in step.
                m_PrintMap.PageLayout = Me.m_MapDocument.PageLayout
            Catch ex As Exception
                MessageBox.Show("位于函数：OpenTemplate(sFilePath)" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' 输出打印
        ''' </summary>
        Public Sub Print()
            Try
                ' With no printer set on the control, nothing is printed and no message is shown.
                If m_PrintMap.Printer Is Nothing Then Exit Sub
                ' Crop mapping prints the page at its true size and clips what does not fit on the
                ' paper, instead of scaling it down.
                m_PrintMap.Page.PageToPrinterMapping = esriPageToPrinterMapping.esriPageMappingCrop
                ' Paper orientation follows the layout page, so a landscape page prints landscape.
                m_PrintMap.Printer.Paper.Orientation = m_PrintMap.Page.Orientation
                Dim pPrinter As ESRI.ArcGIS.Output.IPrinter
                pPrinter = m_PrintMap.Printer
                Dim tmpFormHeight, tmpFormWidth As Double
                pPrinter.Paper.QueryPaperSize(tmpFormWidth, tmpFormHeight)
                If pPrinter.Paper.Orientation <> m_PrintMap.Page.Orientation Then
                    pPrinter.Paper.Orientation = m_PrintMap.Page.Orientation
                End If
                ' Prints only page 1 (from page 1 to page 1) with zero overlap.
                m_PrintMap.PrintPageLayout(1, 1, 0)
            Catch ex As Exception
                ' Any failure shows the same message, which asks the user to check whether the
                ' print file is in use.
                MessageBox.Show("打印出错,请确认打印文件是否被占用", "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' 替换方式打印
        ''' </summary>
        Private Sub PrintByReplace()
            ' Fills the layout's map frame with a copy of the main map and prepares it for print.
            ' The steps are: find the frame, apply time filters, copy the map, set reference scale
            ' and units, clip to the print region, and turn on symbol scaling.
            Dim plyPoly As New PolygonElement
            Try
                Dim pFrame As IMapFrame = Nothing
                Dim pElement As IElement = Nothing
                Dim pGra As IGraphicsContainerSelect
                pGra = CType(m_PrintMap.GraphicsContainer, IGraphicsContainerSelect)
                pGra.SelectAllElements()
                Dim pEnumEle As IEnumElement
                pEnumEle = pGra.SelectedElements
                pEnumEle.Reset()
                Dim pEle As IElement
                pEle = pEnumEle.Next
                While pEle Is Nothing = False
                    If (TypeOf pEle Is IMapFrame) = True Then
                        pElement = pEle
                    End If
                    pEle = pEnumEle.Next
                End While

                ' As in CreateSurround, the last map frame wins; without one, the copy goes into a
                ' new frame that is not on the page.
                If pElement Is Nothing Then
                    Dim pMmap As Map
                    pMmap = New Map
                    pFrame = New MapFrame
                    pFrame.Map = pMmap
                Else

                    pFrame = CType(pElement, IMapFrame)
                End If

                ' Must run before the copy so that the time filters are carried into the printed
                ' map.
                LayerDefinite()
                CopyAndOverwriteMap(m_Map.Map, pFrame.Map)                                  '复制地图
                Me.m_PrintMapActiveView = CType(pFrame.Map, IActiveView)
                Me.m_PrintMapContent = pFrame.Map
                ' PrintView has already set the main map to the chosen print scale, so this
                ' reference scale is the print scale and symbols draw at their design size there.
                Me.m_PrintMapContent.ReferenceScale = m_Map.UpdateMapScale                '置比例尺
                Me.m_PrintMapContent.MapUnits = esriUnits.esriMeters
                Dim pTopoOper As ESRI.ArcGIS.Geometry.ITopologicalOperator
                pTopoOper = CType(m_Map.GetLyrPolygon, ITopologicalOperator)               '获取主地图范围多边形
                ' If the main map gives no polygon, the method returns with the map copied but not
                ' clipped, and the layout is neither updated nor refreshed.
                If pTopoOper Is Nothing Then Exit Sub
                ' Simplify makes the polygon topologically correct before the intersection.
                pTopoOper.Simplify()
                ' Only the area inside both the main map's layer polygon and the user-defined
                ' print region is drawn in the printed map.
                Me.m_PrintMapContent.ClipGeometry = pTopoOper.Intersect(Me.m_Map.DefinedRegion, esriGeometryDimension.esriGeometry2Dimension)

                Dim iLoop As Integer
                Dim pFetLyr As IFeatureLayer
                For iLoop = 0 To Me.m_PrintMapContent.LayerCount - 1
                    If TypeOf Me.m_PrintMapContent.Layer(iLoop) Is IFeatureLayer = False Then Continue For
                    pFetLyr = CType(Me.m_PrintMapContent.Layer(iLoop), IFeatureLayer)
                    ' With symbol scaling on, feature symbols grow and shrink with the map scale
                    ' relative to the reference scale set above.
                    pFetLyr.ScaleSymbols = True
                Next

                ' Tells the layout that the frame changed, so the refresh redraws it with the new
                ' map.
                CType(m_PrintMap.PageLayout, IGraphicsContainer).UpdateElement(pFrame)
                m_PrintMap.Refresh()
            Catch ex As Exception
                MessageBox.Show("位于函数：PrintByReplace" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' 打印设置
        ''' </summary>
        Public Sub PrintSetup()
            Dim wait As frmWait
            ' The wait form is shown only on the first call; later calls reuse the form built
            ' here.
            If Me.m_frmPrintSetup Is Nothing Then
                wait = New frmWait
                wait.SetWaitText("请稍候，正在初始化打印机。。。")                            '避免打印机枚举时间太久但反应迟钝
                wait.Show()
                wait.Refresh()
                Me.m_frmPrintSetup = New frmPrintSetup
                wait.Close()
            End If

            Try
                ' Cancelling leaves the control's printer and page settings unchanged.
                If Me.m_frmPrintSetup.ShowDialog <> DialogResult.OK Then Exit Sub
                ' Printer is assigned first, because the lines below set its paper through
                ' m_PrintMap.Printer.
                Me.m_PrintMap.Printer = Me.m_frmPrintSetup.Printer
                Me.m_PrintMap.Page.Units = Me.m_frmPrintSetup.PageUnits
                Me.m_PrintMap.Page.FormID = Me.m_frmPrintSetup.Page.FormID
                Me.m_PrintMap.Printer.Paper = Me.m_frmPrintSetup.Printer.Paper
                Me.m_PrintMap.Printer.Paper.FormID = Me.m_frmPrintSetup.Printer.Paper.FormID
                ' Custom width and height are applied only when the chosen form is custom;
                ' standard forms take their size from FormID.
                If Me.m_PrintMap.Page.FormID = esriPageFormID.esriPageFormCUSTOM Then
                    Me.m_PrintMap.Page.PutCustomSize(Me.m_frmPrintSetup.PageWidth, Me.m_frmPrintSetup.PageHeight)
                End If

                ' Orientation is set last, after the form size, so that it applies to the final
                ' page size.
                Me.m_PrintMap.Page.Orientation = Me.m_frmPrintSetup.Page.Orientation
                Me.m_PrintMap.Refresh()
            Catch ex As Exception
                MessageBox.Show("位于函数：PrintSetup" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub
        ''' <summary>
        ''' 打印地图,无辅图：布局视图中存在地图要素（主地图的副本），删除布局视图中的所有要素
        ''' </summary>
        ''' <returns></returns>
        Public Function PrintView() As Boolean

            ' Main print preparation. It zooms to the defined region, asks for scale and template,
            ' sets the scale, fills placeholders, then copies and clips the map. It returns True
            ' once these steps have run, and False on a missing region, a cancelled dialog or an
            ' exception.
            Dim bFlag As Boolean = False
            Try
                Dim pFeature As IFeature = Nothing
                Dim pPrintSelect As New frmPrintSelect

                ' The print region is a precondition; without it, nothing is changed.
                If Me.m_Map.DefinedRegion Is Nothing Then
                    MessageBox.Show("请先定义打印范围！", "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                Else
                    Me.m_Map.SetMapExtent(Me.m_Map.DefinedRegion.Envelope, True)                              '自动缩放到定义范围
                End If
                Dim strScale As String
                ' "#" format drops the fraction. When the last two digits are not "00", they are
                ' replaced by "50": 1234 becomes "1250", and 1200 stays "1200".
                strScale = Me.m_Map.UpdateMapScale.ToString("#")
                If BRAVEVAN_ComnLib.String_Right(strScale, 2) <> "00" Then                           '消息比例尺为50的整数倍
                    strScale = BRAVEVAN_ComnLib.String_Left(strScale, Len(strScale) - 2) + "50"
                End If

                pPrintSelect.PrintScale = strScale
                ' Cancelling returns False, but the zoom to the region has already been applied to
                ' the main map.
                If pPrintSelect.ShowDialog <> DialogResult.OK Then Return False
                If pPrintSelect.PrintScale > 0 Then
                    Dim pPoint As IPoint
                    pPoint = New Point
                    If pFeature Is Nothing = False Then
                        pPoint.PutCoords(pFeature.Shape.Envelope.UpperLeft.X + pFeature.Shape.Envelope.Width / 2, pFeature.Shape.Envelope.LowerLeft.Y + pFeature.Shape.Envelope.Height / 2)
                    Else
                        ' Centre of the defined region: X is left plus half the width, Y is bottom
                        ' plus half the height. An envelope from 100 to 300 in X and from 50 to
                        ' 150 in Y gives (200, 100).
                        pPoint.PutCoords(Me.m_Map.DefinedRegion.Envelope.UpperLeft.X + Me.m_Map.DefinedRegion.Envelope.Width / 2, Me.m_Map.DefinedRegion.Envelope.LowerLeft.Y + Me.m_Map.DefinedRegion.Envelope.Height / 2)
                    End If
                    ' The main map is set to the chosen scale around that centre; PrintByReplace
                    ' later reads this scale as the reference scale.
                    Me.m_Map.SetMapScale(pPrintSelect.PrintScale, pPoint)
                End If

                ' Only NoPrint brings up the template dialog or printer setup; other print types
                ' keep the current layout and page settings.
                If pPrintSelect.SelectPrintType = BRAVEVAN_EnumPrintType.NoPrint Then
                    If pPrintSelect.SelectTemplate Then
                        Me.OpenTemplate()
                    Else
                        Me.PrintSetup()
                    End If
                End If

                ' Each call replaces only the first text element whose text is exactly the
                ' placeholder; with a scale of 1250, "1:500" becomes "1:1250". A second run on the
                ' same layout will not find the placeholder again unless the template is reopened.
                Me.UpdatePrintElement("1:500", "1:" & pPrintSelect.PrintScale.ToString("#"))
                Me.UpdatePrintElement("<<绘图日期>>", BRAVEVAN_ComnLib.Sys_GetSystemDate_YMD)
                Me.UpdatePrintElement("<<审核日期>>", "")
                Me.UpdatePrintElement("<<绘图员>>", BRAVEVAN_ComnLib.m_CurrentUserName)
                Me.DrawPrintAnno()                                                                        '打印标注
                ' PrintByReplace handles its own errors, so True is returned even if the map copy
                ' failed.
                Me.PrintByReplace()                                                                       '替换方式打印
                Me.DisviewAnnoLayer()
                Me.m_PrintMap.Refresh()
                Return True
            Catch ex As Exception
                MessageBox.Show("位于函数：PrintView" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
            Return bFlag
        End Function
        ''' <summary>
        ''' 打印地图,无辅图：布局视图中存在地图要素（主地图的副本），删除布局视图中的所有要素
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function PrintView(ByVal bType As Boolean, ByVal dScale As Double) As Boolean
            ' Follows the parameterless PrintView, with three differences: the map is not zoomed
            ' to the region first, there is a default-template option, and the reviewer
            ' placeholder is also cleared.
            Dim bFlag As Boolean = False
            Dim pPrintSelect As frmPrintSelect
            Dim strScale As String
            Try
                pPrintSelect = New frmPrintSelect
                If Me.m_Map.DefinedRegion Is Nothing Then
                    MessageBox.Show("请先定义打印范围！", "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
                ' Rounding starts from the current map scale, because the map has not been zoomed
                ' to the region in this version.
                strScale = Me.m_Map.UpdateMapScale.ToString("#")
                If BRAVEVAN_ComnLib.String_Right(strScale, 2) <> "00" Then                           '消息比例尺为50的整数倍
                    strScale = BRAVEVAN_ComnLib.String_Left(strScale, Len(strScale) - 2) + "50"
                End If

                pPrintSelect.PrintScale = strScale
                If pPrintSelect.ShowDialog <> DialogResult.OK Then Return False
                If pPrintSelect.PrintScale > 0 Then
                    Dim pPoint As IPoint
                    pPoint = New Point
                    Dim pFeature As IFeature = Nothing
                    If pFeature Is Nothing = False Then
                        pPoint.PutCoords(pFeature.Shape.Envelope.UpperLeft.X + pFeature.Shape.Envelope.Width / 2, pFeature.Shape.Envelope.LowerLeft.Y + pFeature.Shape.Envelope.Height / 2)
                    Else
                        pPoint.PutCoords(Me.m_Map.DefinedRegion.Envelope.UpperLeft.X + Me.m_Map.DefinedRegion.Envelope.Width / 2, Me.m_Map.DefinedRegion.Envelope.LowerLeft.Y + Me.m_Map.DefinedRegion.Envelope.Height / 2)
                    End If

                    Me.m_Map.SetMapScale(pPrintSelect.PrintScale, pPoint)
                End If
                If pPrintSelect.SelectPrintType = BRAVEVAN_EnumPrintType.NoPrint Then
                    If pPrintSelect.SelectTemplate Then
                        Me.OpenTemplate()
                    Else
                        If pPrintSelect.DefaultTemplate = True Then
                            ' Opens Templates\General\<m_TemplateName>.mxt; neither argument
                            ' changes which file is used.
                            Me.OpenDefaultTemplate(m_PrintType, pPrintSelect.PrintScale.ToString)
                        Else
                            Me.PrintSetup()
                        End If
                    End If
                End If
                Me.UpdatePrintElement("1:500", "1:" & pPrintSelect.PrintScale.ToString("#"))
                Me.UpdatePrintElement("<<绘图日期>>", BRAVEVAN_ComnLib.Sys_GetSystemDate_YMD)
                Me.UpdatePrintElement("<<审核日期>>", "")
                Me.UpdatePrintElement("<<绘图员>>", BRAVEVAN_ComnLib.m_CurrentUserName)
                ' Reviewer name placeholder is blanked, as is the review date above.
                Me.UpdatePrintElement("<<审核员>>", "")
                Me.DrawPrintAnno()                                                                        '打印标注
                Me.PrintByReplace()                                                                       '替换方式打印
                Me.DisviewAnnoLayer()
                Me.m_PrintMap.Refresh()
                Return True
            Catch ex As Exception
                MessageBox.Show("位于函数：PrintView" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
            Return bFlag
        End Function

        ''' <summary>
        ''' 另存打印模板
        ''' </summary>
        Public Sub SaveAsTemplate()
            ' Saves the current layout as a template under a name the user chooses, then reopens
            ' that file so that the document and the display refer to it.
            Try
                Dim pSaveDialog As New SaveFileDialog
                pSaveDialog.Title = "另存打印模板为..."
                pSaveDialog.Filter = "打印模板文件(*.mxt)|*.mxt"
                pSaveDialog.ShowDialog()
                Dim stFile As String = pSaveDialog.FileName
                ' Cancelling the dialog leaves FileName empty and nothing is saved.
                If stFile = "" Then Exit Sub
                ' With no document yet, one is created at the chosen path and filled with the
                ' current layout.
                If Me.m_MapDocument Is Nothing Then
                    Me.m_MapDocument = New MapDocument
                    Me.m_MapDocument.[New](stFile)
                    Me.m_MapDocument.ReplaceContents(CType(Me.m_PrintMap.PageLayout, IMxdContents))
                End If
                ' Choosing the document's own file is a plain save.
                If stFile = Me.m_MapDocument.DocumentFilename Then
                    Me.SaveTemplate()
                    Exit Sub
                End If
                ' The current layout is captured before OpenTemplate replaces the control's layout
                ' with the file's contents.
                Dim playout As IPageLayout = Me.m_PrintMap.PageLayout
                Me.m_MapDocument.[New](stFile)                                      '重新开始创建新的模板
                Me.OpenTemplate(stFile)
                ' Captured layout is written into the document, then saved, then reopened so that
                ' the control shows what was saved.
                Me.m_MapDocument.ReplaceContents(playout)
                Me.SaveTemplate()
                Me.OpenTemplate(stFile)
            Catch ex As Exception
                MessageBox.Show("位于函数：SaveAsTemplate" & ControlChars.CrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' mxd文档保存
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SaveMapDocument()
            ' Read-only documents are not saved; the user is told instead.
            If Me.m_MapDocument.IsReadOnly(Me.m_MapDocument.DocumentFilename) = True Then
                MsgBox("该文档为只读!", MsgBoxStyle.OkOnly, "保存失败")
                Exit Sub
            End If
            ' Keeps the document's relative path setting and saves without a thumbnail.
            Me.m_MapDocument.Save(Me.m_MapDocument.UsesRelativePaths, False)
            MsgBox("保存成功！", MsgBoxStyle.OkOnly, "保存文档")

        End Sub

        ''' <summary>
        ''' 保存模板
        ''' </summary>
        Public Sub SaveTemplate()
            Try
                ' Without a document there is nothing to save to.
                If Me.m_MapDocument Is Nothing Then
                    MessageBox.Show("没有模板文件!", "保存模板", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If Me.m_MapDocument.IsReadOnly(Me.m_MapDocument.DocumentFilename) = True Then
                    MessageBox.Show("文件" & vbCrLf & Me.m_MapDocument.DocumentFilename & vbCrLf & "为只读!", "保存模板", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' Writes to the document's current file name, keeps its relative path setting and
                ' creates no thumbnail.
                Me.m_MapDocument.Save(m_MapDocument.UsesRelativePaths, False)
                MessageBox.Show("打印模板保存成功!", "保存模板", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("位于函数：SaveTemplate" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        End Sub

        ''' <summary>
        ''' 更新打印模板中的文字元素
        ''' </summary>
        ''' <param name="strText"></param>
        Private Sub UpdatePrintElement(ByVal sSourseText As String, ByVal strText As String)
            ' Replaces the text of the first layout text element that exactly equals sSourseText
            ' and then stops. When no element matches, the layout is unchanged; errors are ignored
            ' without any message.
            Try
                Dim pGra As IGraphicsContainerSelect
                pGra = CType(m_PrintMap.GraphicsContainer, IGraphicsContainerSelect)
                ' Selection is used only to enumerate the elements, and it is left in place
                ' afterwards.
                pGra.SelectAllElements()
                Dim pEnumEle As IEnumElement
                pEnumEle = pGra.SelectedElements
                pEnumEle.Reset()
                Dim pEle As IElement
                pEle = pEnumEle.Next
                While pEle Is Nothing = False
                    If (TypeOf pEle Is ITextElement) = True Then
                        Dim pTextEle As ITextElement
                        pTextEle = CType(pEle, ITextElement)
                        If (pTextEle.Text = sSourseText) = True Then
                            pTextEle.Text = strText
                            ' Stops after the first match, so duplicate placeholders beyond the
                            ' first keep their text.
                            Exit Sub
                        End If
                    End If
                    pEle = pEnumEle.Next
                End While
            Catch ex As Exception

            End Try

        End Sub
#End Region
    End Class


End Namespace
