' Stand-in for the GIS engine (ESRI.ArcGIS.Output): the printer and its paper (a queue reached
' through System.Drawing.Printing) and the JPEG exporter. Written from the callers.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Output

    Public Interface IPaper
        Property PrinterName() As String
        ''' <summary>A page form number as in esriPageFormID (0-11), or -1 for the printer's default paper.</summary>
        Property FormID() As Short
        Property Orientation() As Short
        ''' <summary>Paper size in inches as the paper lies (after orientation).</summary>
        Sub QueryPaperSize(ByRef Width As Double, ByRef Height As Double)
    End Interface

    Public Class Paper
        Implements IPaper

        Private ReadOnly m_Settings As New PrinterSettings
        Private m_FormID As Short = -1
        Private m_Orientation As Short = 1

        ''' <summary>Starts on the system's default printer, or the first installed one.</summary>
        Public Sub New()
            If String.IsNullOrEmpty(m_Settings.PrinterName) OrElse Not m_Settings.IsValid Then
                If PrinterSettings.InstalledPrinters.Count > 0 Then m_Settings.PrinterName = PrinterSettings.InstalledPrinters(0)
            End If
            Try
                If m_Settings.IsValid AndAlso m_Settings.DefaultPageSettings.Landscape Then m_Orientation = 2
            Catch ex As Exception
            End Try
        End Sub

        Friend ReadOnly Property Settings() As PrinterSettings
            Get
                Return m_Settings
            End Get
        End Property

        Public Property PrinterName() As String Implements IPaper.PrinterName
            Get
                Return m_Settings.PrinterName
            End Get
            Set(ByVal value As String)
                m_Settings.PrinterName = value
            End Set
        End Property

        Public Property FormID() As Short Implements IPaper.FormID
            Get
                Return m_FormID
            End Get
            Set(ByVal value As Short)
                m_FormID = value
            End Set
        End Property

        Public Property Orientation() As Short Implements IPaper.Orientation
            Get
                Return m_Orientation
            End Get
            Set(ByVal value As Short)
                If value <> 1 AndAlso value <> 2 Then Throw New ArgumentOutOfRangeException("Orientation", "1 portrait or 2 landscape")
                m_Orientation = value
            End Set
        End Property

        ''' <summary>Portrait size in inches: the standard form, else the printer's default paper, else Letter.</summary>
        Friend Function PortraitInches() As SizeF
            Dim s As SizeF = SizeF.Empty
            If m_FormID >= 0 AndAlso m_FormID <= esriPageFormID.esriPageFormA0 Then s = Page.FormSizeInches(CType(m_FormID, esriPageFormID))
            If s.IsEmpty Then
                Try
                    If m_Settings.IsValid Then
                        Dim ps As PaperSize = m_Settings.DefaultPageSettings.PaperSize
                        s = New SizeF(ps.Width / 100.0F, ps.Height / 100.0F)
                    End If
                Catch ex As Exception
                End Try
            End If
            If s.IsEmpty OrElse s.Width <= 0 Then s = New SizeF(8.5F, 11)
            Return New SizeF(Math.Min(s.Width, s.Height), Math.Max(s.Width, s.Height))
        End Function

        Public Sub QueryPaperSize(ByRef Width As Double, ByRef Height As Double) Implements IPaper.QueryPaperSize
            Dim s As SizeF = PortraitInches()
            If m_Orientation = 2 Then
                Width = s.Height : Height = s.Width
            Else
                Width = s.Width : Height = s.Height
            End If
        End Sub

        ''' <summary>The printer's paper size closest to this paper (within 0.1 inch), or Nothing.</summary>
        Friend Function MatchPaperSize() As PaperSize
            If m_FormID < 0 Then Return Nothing
            Dim want As SizeF = PortraitInches()
            For Each ps As PaperSize In m_Settings.PaperSizes
                Dim w As Single = Math.Min(ps.Width, ps.Height) / 100.0F, h As Single = Math.Max(ps.Width, ps.Height) / 100.0F
                If Math.Abs(w - want.Width) < 0.1 AndAlso Math.Abs(h - want.Height) < 0.1 Then Return ps
            Next
            Return Nothing
        End Function
    End Class

    Public Interface IPrinter
        Property Paper() As IPaper
        ReadOnly Property Name() As String
    End Interface

    ''' <summary>A printer queue of the system (CUPS under Mono), reached through System.Drawing.Printing.</summary>
    Public Class SystemPrinter
        Implements IPrinter

        Private m_Paper As IPaper = New Paper

        Public Property Paper() As IPaper Implements IPrinter.Paper
            Get
                Return m_Paper
            End Get
            Set(ByVal value As IPaper)
                If value Is Nothing Then Throw New ArgumentNullException("Paper")
                m_Paper = value
            End Set
        End Property

        Public ReadOnly Property Name() As String Implements IPrinter.Name
            Get
                Return m_Paper.PrinterName
            End Get
        End Property
    End Class

    Public Interface IExport
        Property ExportFileName() As String
        Property Resolution() As Double
        ''' <summary>Pixel rectangle of the image: (0, 0) to (width, height).</summary>
        Property PixelBounds() As IEnvelope
        ''' <summary>Creates the image and returns the device context number to draw on (IActiveView.Output).</summary>
        Function StartExporting() As Integer
        Sub FinishExporting()
        Sub Cleanup()
    End Interface

    Public Interface IExportJPEG
        Property Quality() As Short
    End Interface

    Public Class ExportJPEG
        Implements IExport, IExportJPEG

        Private m_File As String = ""
        Private m_Resolution As Double = 96
        Private m_Bounds As IEnvelope
        Private m_Quality As Short = 90
        Private m_Bitmap As Bitmap
        Private m_Graphics As Graphics
        Private m_hDC As Integer

        Public Property ExportFileName() As String Implements IExport.ExportFileName
            Get
                Return m_File
            End Get
            Set(ByVal value As String)
                m_File = If(value, "")
            End Set
        End Property

        Public Property Resolution() As Double Implements IExport.Resolution
            Get
                Return m_Resolution
            End Get
            Set(ByVal value As Double)
                m_Resolution = value
            End Set
        End Property

        Public Property PixelBounds() As IEnvelope Implements IExport.PixelBounds
            Get
                Return m_Bounds
            End Get
            Set(ByVal value As IEnvelope)
                m_Bounds = value
            End Set
        End Property

        Public Property Quality() As Short Implements IExportJPEG.Quality
            Get
                Return m_Quality
            End Get
            Set(ByVal value As Short)
                m_Quality = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the ArcObjects exporter, which returns a real Windows device context handle, this
        ''' stub returns a key into DeviceContexts that stands for the bitmap's Graphics. Only code
        ''' that resolves that key through DeviceContexts can draw on it.
        ''' </summary>
        Public Function StartExporting() As Integer Implements IExport.StartExporting
            If m_Bounds Is Nothing OrElse m_Bounds.IsEmpty Then Throw New InvalidOperationException("PixelBounds not set")
            Dim w As Integer = CInt(Math.Round(m_Bounds.Width)), h As Integer = CInt(Math.Round(m_Bounds.Height))
            If w <= 0 OrElse h <= 0 Then Throw New InvalidOperationException("PixelBounds is empty")
            Cleanup()
            m_Bitmap = New Bitmap(w, h, PixelFormat.Format24bppRgb)
            m_Bitmap.SetResolution(CSng(m_Resolution), CSng(m_Resolution))
            m_Graphics = Graphics.FromImage(m_Bitmap)
            m_Graphics.Clear(Color.White)
            m_hDC = DeviceContexts.Register(m_Graphics)
            Return m_hDC
        End Function

        Public Sub FinishExporting() Implements IExport.FinishExporting
            If m_Bitmap Is Nothing Then Throw New InvalidOperationException("StartExporting was not called")
            If m_File = "" Then Throw New InvalidOperationException("ExportFileName not set")
            m_Graphics.Flush()
            Dim codec As ImageCodecInfo = Nothing
            For Each c As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
                If c.FormatID = ImageFormat.Jpeg.Guid Then codec = c
            Next
            If codec Is Nothing Then
                m_Bitmap.Save(m_File, ImageFormat.Jpeg)
            Else
                Using p As New EncoderParameters(1)
                    p.Param(0) = New EncoderParameter(Encoder.Quality, CLng(m_Quality))
                    m_Bitmap.Save(m_File, codec, p)
                End Using
            End If
        End Sub

        Public Sub Cleanup() Implements IExport.Cleanup
            If m_hDC <> 0 Then DeviceContexts.Release(m_hDC)
            m_hDC = 0
            If m_Graphics IsNot Nothing Then m_Graphics.Dispose()
            m_Graphics = Nothing
            If m_Bitmap IsNot Nothing Then m_Bitmap.Dispose()
            m_Bitmap = Nothing
        End Sub
    End Class

    Public Class ExportJPEGClass
        Inherits ExportJPEG
    End Class

End Namespace
