' A Windows Forms dialog that lets the user pick an installed printer, paper and orientation, and
' shows the result on the ArcGIS page in PageViewCtl. The printer combo, the printer dialog and
' the page setup dialog all feed m_PrinterSettings and m_PageSettings. Two refresh routines then
' copy paper name, source, orientation and size from those settings onto the page in inches.
' ApplySettings pushes the chosen printer and the page form or custom size onto the page and
' printer, and records the queried size for PageWidth and PageHeight. The unit combo rescales the
' size text boxes, using m_PreUnit to remember which unit the boxes currently hold.
Imports System.Drawing.Printing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace Print
''' <summary>
''' Callers read the outcome through the read-only properties after the user applies settings.
''' PageUnits, Printer and Page read straight from PageViewCtl, while PageWidth and PageHeight
''' return values cached by ApplySettings.
''' </summary>
Public Class frmPrintSetup
    ''' <summary>
    ''' Starts as the same object the print dialog holds, and is replaced whenever a dialog returns
    ''' OK; it is the source for the printer name and the default page settings.
    ''' </summary>
    Private m_PrinterSettings As PrinterSettings
    ''' <summary>
    ''' Its PaperSize supplies the page dimensions in both refresh routines, so the page size
    ''' follows this object even when the printer changes.
    ''' </summary>
    Private m_PageSettings As Drawing.Printing.PageSettings
    ''' <summary>
    ''' Filled only by ApplySettings through Page.QuerySize, so it stays 0 until a same-as-printer
    ''' or custom-size apply has run.
    ''' </summary>
    Private m_dblWidth As Double
    Private m_dblHeight As Double
    ''' <summary>
    ''' Unit the size text boxes are currently expressed in; cboMapPageUnit_SelectedIndexChanged
    ''' converts from this to m_CurUnit and then copies m_CurUnit into it.
    ''' </summary>
    Private m_PreUnit As esriUnits
    Private m_CurUnit As esriUnits

    Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		m_PrinterSettings = PrintDialog1.PrinterSettings
		m_PageSettings = PageSetupDialog1.PageSettings

	End Sub
	Public ReadOnly Property PageUnits() As esriUnits
		Get
			' Reports the page's live unit, which the refresh routines reset to inches and the
			' unit combo can change.
			Return (PageViewCtl.Page.Units)
		End Get
	End Property
	Public ReadOnly Property PageWidth() As Double
		Get
			Return m_dblWidth
		End Get
	End Property
	Public ReadOnly Property PageHeight() As Double
		Get
			Return m_dblHeight
		End Get
	End Property

	Public ReadOnly Property Printer() As IPrinter
		Get
			Return (PageViewCtl.Printer)
		End Get
	End Property

	Public ReadOnly Property Page() As IPage
		Get
			Return PageViewCtl.Page()
		End Get
	End Property


    ''' <summary>
    ''' Also runs when GetDefaultSettings, SetSettings or btnPageSettings_Click set SelectedIndex,
    ''' so each programmatic selection refreshes the page from the printer as well.
    ''' </summary>
    Private Sub cboPrinterName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPrinterName.SelectedIndexChanged
        Try
            Dim index As Integer
            Dim printer As String
            index = cboPrinterName.SelectedIndex
            ' The previous name and index are kept so an invalid choice can be rolled back.
            printer = m_PrinterSettings.PrinterName


            m_PrinterSettings.PrinterName = Convert.ToString(cboPrinterName.SelectedItem)
            ' IsValid is false when the name does not match a printer the system can use; the
            ' settings object is then put back to the earlier printer.
            If Not m_PrinterSettings.IsValid Then
                MessageBox.Show("指定的打印机" + vbCrLf + m_PrinterSettings.PrinterName + vbCrLf + "无效！", "改变打印机", MessageBoxButtons.OK, MessageBoxIcon.Information)
                m_PrinterSettings.PrinterName = printer
                ' Restoring the index raises this handler again, this time with the earlier
                ' printer's name.
                cboPrinterName.SelectedIndex = index
            Else
                RefreshPaperSizeAndSourceFromPrinter()
            End If

        Catch ex As Exception
            MessageBox.Show("位于函数：cboPrinterName_SelectedIndexChanged" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Only an OK result changes anything; on cancel the current settings and combo stay as they
    ''' were.
    ''' </summary>
    Private Sub btnPrinterProp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrinterProp.Click
        If PrintDialog1.ShowDialog() = DialogResult.OK Then
            m_PrinterSettings = PrintDialog1.PrinterSettings
            SetSettings()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the printer list after the print dialog and reselects the dialog's printer, in the
    ''' same steps as GetDefaultSettings.
    ''' </summary>
    Private Sub SetSettings()
        Try
            Dim index As Integer
            Dim oldPrinterSettings As PrinterSettings
            oldPrinterSettings = m_PrinterSettings
            'Get Installed Printers
            cboPrinterName.Items.Clear()

            For index = 0 To PrinterSettings.InstalledPrinters.Count - 1
                cboPrinterName.Items.Add(PrinterSettings.InstalledPrinters.Item(index))
            Next

            'Add Default Printer
            For index = 0 To cboPrinterName.Items.Count - 1
                If Convert.ToString(cboPrinterName.Items.Item(index)) = m_PrinterSettings.PrinterName Then
                    ' Selecting the matching entry raises cboPrinterName_SelectedIndexChanged,
                    ' which writes the same name back and refreshes the page; if no entry matches,
                    ' nothing is selected.
                    cboPrinterName.SelectedIndex = index
                    Exit For
                End If
            Next
            m_PrinterSettings = oldPrinterSettings
            RefreshPaperSizeAndSourceFromPrinter()

            ' Orientation was just set by RefreshPaperSizeAndSourceFromPrinter, so the radio
            ' buttons follow the printer's default landscape flag (1 portrait, 2 landscape).
            If PageViewCtl.Page.Orientation = 1 Then
                rdoMapPagePortrait.Checked = True
            Else
                rdoMapPageLandscape.Checked = True
            End If
            ' Hands the current settings back to the print dialog so it opens on the same printer
            ' next time.
            PrintDialog1.PrinterSettings = m_PrinterSettings
        Catch ex As Exception
            MessageBox.Show("位于函数：GetdefaultSettings" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnPageSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPageSettings.Click
        Try
            ' Both the dialog and m_PageSettings are pointed at the current printer before
            ' showing, so the paper list offered matches the selected printer.
            PageSetupDialog1.PrinterSettings = m_PrinterSettings
            m_PageSettings.PrinterSettings = m_PrinterSettings
            ' Margins are hidden in the dialog; only paper, source, orientation and printer are
            ' taken from it.
            PageSetupDialog1.AllowMargins = False
            Dim index As Integer

            If PageSetupDialog1.ShowDialog() = DialogResult.OK Then
                If PageSetupDialog1.PageSettings.PaperSource.Kind = PaperSourceKind.Custom Then
                End If
                m_PrinterSettings = PageSetupDialog1.PrinterSettings
                m_PageSettings.PrinterSettings = m_PrinterSettings
                ' Reselecting the printer fires the combo handler, which refreshes from the
                ' printer first; RefreshPaperSizeAndSourceFromPage then runs last, so the page
                ' settings determine what is shown.
                For index = 0 To cboPrinterName.Items.Count - 1
                    If Convert.ToString(cboPrinterName.Items.Item(index)) = m_PrinterSettings.PrinterName Then
                        cboPrinterName.SelectedIndex = index
                        Exit For
                    End If
                Next
                RefreshPaperSizeAndSourceFromPage()
            End If
        Catch ex As Exception
            MessageBox.Show("位于函数：btnPageSettings_Click" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the page setup's paper name, source and orientation into the read-only text boxes,
    ''' then sizes the page from the paper.
    ''' </summary>
    Private Sub RefreshPaperSizeAndSourceFromPage()
        Try

            txtPaperSize.Text = m_PageSettings.PaperSize.PaperName
            txtPaperSource.Text = m_PageSettings.PaperSource.SourceName
            If m_PageSettings.Landscape = True Then
                txtDirection.Text = "横向"
                ' Orientation codes used throughout the form: 2 for landscape, 1 for portrait.
                PageViewCtl.Page.Orientation = 2
            Else
                txtDirection.Text = "纵向"
                PageViewCtl.Page.Orientation = 1
            End If
            ' Units are set to inches before PutCustomSize because PaperSize reports hundredths of
            ' an inch; for example 850 by 1100 becomes an 8.5 by 11 inch page.
            PageViewCtl.Page.Units = esriUnits.esriInches
            PageViewCtl.Page.PutCustomSize(m_PageSettings.PaperSize.Width / 100, m_PageSettings.PaperSize.Height / 100)
            ' Zooming after resizing keeps the whole new page visible in the preview.
            PageViewCtl.ZoomToWholePage()
            PageViewCtl.Refresh()
        Catch ex As Exception
            MessageBox.Show("位于函数：RefreshPaperSizeAndSourceFromPage" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' OK and Apply run the same routine.
        ApplySettings()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ApplySettings()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click


    End Sub

    ''' <summary>
    ''' GetDefaultSettings leaves Page.Units in inches, so both unit trackers start at inches to
    ''' match the text boxes' starting unit.
    ''' </summary>
    Private Sub frmPrintSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetDefaultSettings()
        ' Clears any graphics from the preview so only the blank page outline is shown.
        PageViewCtl.GraphicsContainer.DeleteAllElements()
        m_PreUnit = esriUnits.esriInches
        m_CurUnit = esriUnits.esriInches

    End Sub
    ''' <summary>
    ''' Fills the printer combo from the installed printers, selects the one m_PrinterSettings
    ''' names, and syncs the page and radio buttons from it.
    ''' </summary>
    Private Sub GetDefaultSettings()
        Try
            Dim index As Integer
            'Get Installed Printers
            cboPrinterName.Items.Clear()

            For index = 0 To PrinterSettings.InstalledPrinters.Count - 1
                cboPrinterName.Items.Add(PrinterSettings.InstalledPrinters.Item(index))
            Next

            'Add Default Printer
            For index = 0 To cboPrinterName.Items.Count - 1
                ' The string comparison is exact, so a name that differs only in case leaves the
                ' combo unselected.
                If Convert.ToString(cboPrinterName.Items.Item(index)) = m_PrinterSettings.PrinterName Then
                    cboPrinterName.SelectedIndex = index
                    Exit For
                End If
            Next

            RefreshPaperSizeAndSourceFromPrinter()

            If PageViewCtl.Page.Orientation = 1 Then
                rdoMapPagePortrait.Checked = True
            Else
                rdoMapPageLandscape.Checked = True
            End If
            PrintDialog1.PrinterSettings = m_PrinterSettings
        Catch ex As Exception
            MessageBox.Show("位于函数：GetdefaultSettings" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Names and orientation come from the printer's default page settings, while the width and
    ''' height come from m_PageSettings.PaperSize, converted from hundredths of an inch as in the
    ''' page variant.
    ''' </summary>
    Private Sub RefreshPaperSizeAndSourceFromPrinter()
        Try
            txtPaperSize.Text = m_PrinterSettings.DefaultPageSettings.PaperSize.PaperName
            txtPaperSource.Text = m_PrinterSettings.DefaultPageSettings.PaperSource.SourceName

            If m_PrinterSettings.DefaultPageSettings.Landscape = True Then
                txtDirection.Text = "横向"
                PageViewCtl.Page.Orientation = 2
            Else
                txtDirection.Text = "纵向"
                PageViewCtl.Page.Orientation = 1
            End If
            PageViewCtl.Page.Units = esriUnits.esriInches

            PageViewCtl.Page.PutCustomSize(m_PageSettings.PaperSize.Width / 100, m_PageSettings.PaperSize.Height / 100)
            PageViewCtl.ZoomToWholePage()
            PageViewCtl.Refresh()
        Catch ex As Exception
            MessageBox.Show("位于函数：RefreshPaperSizeandSourceFromPrinter" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub ApplySettings()
        Try
            ' With same-as-printer checked, the page takes its form from the printer and the
            ' resulting size is read back into m_dblWidth and m_dblHeight.
            If chkSameAsPrinter.Checked = True Then
                PageViewCtl.Printer.paper.PrinterName = Convert.ToString(cboPrinterName.SelectedItem)
                PageViewCtl.Page.FormID = esriPageFormID.esriPageFormSameAsPrinter
                PageViewCtl.Page.QuerySize(m_dblWidth, m_dblHeight)

            Else
                PageViewCtl.Printer.paper.PrinterName = Convert.ToString(cboPrinterName.SelectedItem)
                If cboMapPageSize.SelectedIndex = cboMapPageSize.Items.Count - 1 Then
                    PageViewCtl.Page.PutCustomSize(Convert.ToDouble(txtMapPageWidth.Text), Convert.ToDouble(txtMapPageLength.Text))
                    PageViewCtl.Page.QuerySize(m_dblWidth, m_dblHeight)
                Else
                    ' Any other entry is used directly as the page FormID, so the combo order must
                    ' follow esriPageFormID; this branch does not refresh m_dblWidth or
                    ' m_dblHeight.
                    PageViewCtl.Page.FormID = Convert.ToInt16(cboMapPageSize.SelectedIndex)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("位于函数：ApplySettings" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub cboMapPageSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMapPageSize.SelectedIndexChanged
        Try
            ' The same index drives both the page and the printer paper form, and the resulting
            ' size is written into the text boxes in the page's current unit.
            PageViewCtl.Page.FormID = cboMapPageSize.SelectedIndex
            PageViewCtl.Printer.Paper.FormID = cboMapPageSize.SelectedIndex
            Dim dblW, dblH As Double
            PageViewCtl.Page.QuerySize(dblW, dblH)
            txtMapPageLength.Text = Convert.ToString(dblH)
            txtMapPageWidth.Text = Convert.ToString(dblW)
            ' Units with no entry in the unit combo leave its selection unchanged; the listed ones
            ' map inches 0, centimeters 1, millimeters 2, meters 3.
            Select Case PageViewCtl.Page.Units
                Case esriUnits.esriInches
                    cboMapPageUnit.SelectedIndex = 0
                Case esriUnits.esriPoints, esriUnits.esriFeet, esriUnits.esriYards, esriUnits.esriMiles, esriUnits.esriNauticalMiles
                Case esriUnits.esriMillimeters
                    ' Changing SelectedIndex here raises cboMapPageUnit_SelectedIndexChanged,
                    ' which rescales the just-written text from m_PreUnit to the new unit.
                    cboMapPageUnit.SelectedIndex = 2
                Case esriUnits.esriCentimeters
                    cboMapPageUnit.SelectedIndex = 1
                Case esriUnits.esriMeters
                    cboMapPageUnit.SelectedIndex = 3
            End Select
        Catch ex As Exception
            MessageBox.Show("位于函数：cboMapSize_SelectedIndexChanged" & vbCrLf & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the combo index to a unit, applies it to the page, then converts the two text boxes
    ''' from m_PreUnit to that unit.
    ''' </summary>
    Private Sub cboMapPageUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMapPageUnit.SelectedIndexChanged
        Try
            Select Case cboMapPageUnit.SelectedIndex
                Case 0
                    m_CurUnit = esriUnits.esriInches
                Case 1
                    m_CurUnit = esriUnits.esriCentimeters
                Case 2
                    m_CurUnit = esriUnits.esriMillimeters
                Case 3
                    m_CurUnit = esriUnits.esriMeters
            End Select
            PageViewCtl.Page.Units = m_CurUnit

            ' Conversion factors are fixed multipliers; for example 8.5 inches to centimeters
            ' gives 8.5 × 2.54 = 21.59, and back with 0.3937 gives 8.499983, so repeated switching
            ' can drift slightly.
            Select Case m_PreUnit
                Case esriUnits.esriInches
                    Select Case m_CurUnit
                        Case esriUnits.esriMeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 0.0254).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 0.0254).ToString
                        Case esriUnits.esriCentimeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 2.54).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 2.54).ToString
                        Case esriUnits.esriMillimeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 25.4).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 25.4).ToString
                    End Select
                Case esriUnits.esriCentimeters
                    Select Case m_CurUnit
                        Case esriUnits.esriMeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 0.01).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 0.01).ToString
                        Case esriUnits.esriInches
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 0.3937).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 0.3937).ToString
                        Case esriUnits.esriMillimeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 10).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 10).ToString
                        ' Pairs with the same unit on both sides, and any pair not listed, leave
                        ' the text unchanged.
                        Case esriUnits.esriCentimeters
                    End Select
                Case esriUnits.esriMeters
                    Select Case m_CurUnit
                        Case esriUnits.esriInches
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 39.37).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 39.37).ToString
                        Case esriUnits.esriCentimeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 100).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 100).ToString
                        Case esriUnits.esriMillimeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 1000).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 1000).ToString
                    End Select
                Case esriUnits.esriMillimeters
                    Select Case m_CurUnit
                        Case esriUnits.esriMeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 0.001).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 0.001).ToString
                        Case esriUnits.esriCentimeters
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 0.1).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 0.1).ToString
                        Case esriUnits.esriInches
                            txtMapPageLength.Text = (Convert.ToDouble(txtMapPageLength.Text) * 0.03937).ToString
                            txtMapPageWidth.Text = (Convert.ToDouble(txtMapPageWidth.Text) * 0.03937).ToString
                    End Select
            End Select
            m_PreUnit = m_CurUnit
        Catch
            Return
        End Try


    End Sub

    Private Function IsNumberic(ByVal oText As String) As Boolean
        Try
            Dim value As Double = Convert.ToDouble(oText)

            Return True
        Catch
            Return False
        End Try

    End Function

    Private Sub txtMapPageLength_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMapPageLength.TextChanged
        ' Empty text is allowed, so clearing the box after the warning raises this handler again
        ' without a second message.
        If Not (txtMapPageLength.Text = "" OrElse IsNumberic(txtMapPageLength.Text)) Then
            MessageBox.Show("请输入数值！", "打印设置", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtMapPageLength.Text = ""
        End If
    End Sub

    Private Sub txtMapPageWidth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMapPageWidth.TextChanged
        If Not (txtMapPageWidth.Text = "" OrElse IsNumberic(txtMapPageWidth.Text)) Then
            MessageBox.Show("请输入数值！", "打印设置", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtMapPageWidth.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' GroupBox4 is enabled only while the same-as-printer box is unchecked.
    ''' </summary>
    Private Sub chkSameAsPrinter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSameAsPrinter.CheckedChanged
        If chkSameAsPrinter.Checked = False Then
            GroupBox4.Enabled = True
        Else
            GroupBox4.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The Click handlers use the same orientation codes as the refresh routines, 2 for landscape
    ''' and 1 for portrait, set through the page layout's page.
    ''' </summary>
    Private Sub rdoMapPageLandscape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoMapPageLandscape.Click
        If rdoMapPageLandscape.Checked = True Then
            PageViewCtl.PageLayout.Page.Orientation = 2
        End If
    End Sub


    Private Sub rdoMapPagePortrait_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoMapPagePortrait.Click
        If rdoMapPagePortrait.Checked = True Then
            PageViewCtl.PageLayout.Page.Orientation = 1
        End If
    End Sub

End Class
End Namespace
