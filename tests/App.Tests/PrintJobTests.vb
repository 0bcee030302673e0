' Drives the print view end to end. Each fact fills a DialogScript with handlers keyed by form
' type and with canned message-box answers, then opens FrmPrintView on a map so that its Load runs
' through those dialogs. The fact then acts through the view's toolbar, the layout control or the
' print manager, and checks page elements, written files and the messages seen. Controls and
' private fields are found by name strings, and protected WinForms handlers are raised by
' reflection, so renaming any of them breaks these tests at run time, not compile time. Several
' facts change files under Templates and put them back in Finally blocks, so they share state
' through the disk.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ComnLib
Imports MapCore
Imports Print

''' <summary>
''' One test per job of the print view, each started the way the program starts (StartUp's sample map, FrmPrintView),
''' with the modal dialogs answered by a DialogScript.
''' </summary>
Public Class PrintJobTests

#Region " helpers "
    ''' <summary>
    ''' Puts the Templates folder under the start-up directory ahead of the parts, so
    ''' Templates("Custom", "a.mxt") gives StartupPath/Templates/Custom/a.mxt.
    ''' </summary>
    Private Shared Function Templates(ByVal ParamArray parts() As String) As String
        Return Path.Combine({Application.StartupPath, "Templates"}.Concat(parts).ToArray())
    End Function

    ''' <summary>
    ''' Works by selecting every element and reading the selection back, so it leaves all elements
    ''' of the layout selected as a side effect.
    ''' </summary>
    Private Shared Function Elements(ByVal layout As AxPageLayoutControl) As List(Of IElement)
        Dim result As New List(Of IElement)
        Dim sel As IGraphicsContainerSelect = CType(layout.GraphicsContainer, IGraphicsContainerSelect)
        sel.SelectAllElements()
        Dim en As IEnumElement = sel.SelectedElements
        en.Reset()
        ' The enumerator signals its end with Nothing, so the loop also stops at the first Nothing
        ' it returns.
        Dim e As IElement = en.Next()
        While e IsNot Nothing
            result.Add(e)
            e = en.Next()
        End While
        Return result
    End Function

    ''' <summary>
    ''' Keeps only text elements, in selection order and with duplicates, so map frames and legend
    ''' frames never appear here.
    ''' </summary>
    Private Shared Function Texts(ByVal layout As AxPageLayoutControl) As List(Of String)
        Return Elements(layout).OfType(Of ITextElement)().Select(Function(t) t.Text).ToList()
    End Function

    ''' <summary>frmPrintSelect: scale 1:1000 with "choose a template", then the template dialog closed (default.mxt stays).</summary>
    Private Shared Function SelectScale(ByVal script As DialogScript, Optional ByVal scale As String = "1000") As DialogScript
        ' The handlers are chained in the order the view opens the dialogs: the scale selection
        ' first, then the template dialog that rdoTemplate makes it open. The default "1000" is
        ' what the tests later expect on the page as "1:1000".
        Return script.On(Of frmPrintSelect)(Sub(f)
                                                Ctl(Of ComboBox)(f, "cboPrintScale").Text = scale
                                                Ctl(Of RadioButton)(f, "rdoTemplate").Checked = True
                                                Ctl(Of Button)(f, "btnOK").PerformClick()
                                            End Sub).On(Of frmPrintTemplate)(Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
    End Function

    ''' <summary>Opens the print view on the sample map; its Load runs PrintView with the dialogs the script answers.</summary>
    Private Shared Function OpenView(ByVal script As DialogScript, Optional ByVal map As BRAVEVAN_Map = Nothing) As FrmPrintView
        ' If(map, …) calls CreateSampleMap only when no map is passed, so each view normally gets
        ' a fresh map and tests do not share map state through it.
        Dim view As New FrmPrintView(If(map, StartUp.CreateSampleMap()))
        view.Show()
        ' Runs pending window messages so that the dialogs started from Load have been answered
        ' before the caller inspects the layout.
        Pump()
        Return view
    End Function

    Private Shared Function Layout(ByVal view As FrmPrintView) As AxPageLayoutControl
        Return Ctl(Of AxPageLayoutControl)(view, "AxPageLayoutControl1")
    End Function

    Private Shared Function Manager(ByVal view As FrmPrintView) As BRAVEVAN_PrintMgr
        ' Reads the view's private m_PrintMgr field by name, because the tests call the manager's
        ' methods directly, bypassing the toolbar.
        Return Field(Of BRAVEVAN_PrintMgr)(view, "m_PrintMgr")
    End Function

    ''' <summary>Presses a button of the view's own toolbar (tblCustom), by its Tag.</summary>
    Private Shared Sub Press(ByVal view As FrmPrintView, ByVal tag As String)
        Dim bar As ToolBar = Ctl(Of ToolBar)(view, "tblCustom")
        ' First throws if no button carries the tag, so a misspelt tag fails here rather than
        ' silently pressing nothing.
        Dim button As ToolBarButton = bar.Buttons.Cast(Of ToolBarButton)().First(Function(b) CStr(b.Tag) = tag)
        ' OnButtonClick is protected, so it is invoked by reflection; this raises the toolbar's
        ' ButtonClick handling without hit-testing or needing the view to be visible.
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bar, {New ToolBarButtonClickEventArgs(button)})
    End Sub

    ''' <summary>A click on the layout control (it hands the mouse to its CurrentTool).</summary>
    Private Shared Sub ClickLayout(ByVal layout As AxPageLayoutControl, ByVal x As Integer, ByVal y As Integer)
        ' The method is looked up on Control but is virtual, so Invoke runs the layout control's
        ' override. Only a left-button mouse-down with one click at (x, y) is sent; no mouse-up or
        ' move follows.
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(layout, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>The Enter key typed in a control: the control and then its form handle it as a typed key.</summary>
    Private Shared Sub PressEnter(ByVal c As Control)
        ' &H100 is WM_KEYDOWN with the key code as wParam. Reading c.Handle creates the control's
        ' window if it does not yet exist.
        Dim m As Message = Message.Create(c.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
        ' PreProcessMessage runs the key through the control's and then the form's key
        ' preprocessing, the path by which a form's accept button would react to Enter. The
        ' message is never dispatched to the window procedure.
        c.PreProcessMessage(m)
    End Sub

    Private Shared Sub Finish(ByVal view As FrmPrintView, ByVal script As DialogScript)
        ' Pumps once more so any dialog still queued opens and is answered before the script's
        ' state is checked.
        Pump()
        ' Errors are joined into one string so that a failure shows all of them at once; the
        ' expected value is the empty string.
        Assert.Equal("", String.Join(vbLf, script.Errors))
        Assert.Equal(0, script.Pending)
        ' The view is closed before the script is disposed, so handlers are still in place for
        ' anything the close itself might show.
        view.Close()
        script.Dispose()
    End Sub
#End Region

    <Fact>
    Public Sub PrintPreview_FillsTheTemplateAndTheMapFrame()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim pageTexts As List(Of String) = Texts(Layout(view))
                   ' The scale chosen in frmPrintSelect must appear on the page, together with
                   ' today's date and the current user name that replace the template's
                   ' placeholders.
                   Assert.Contains("1:1000", pageTexts)
                   Assert.Contains(BRAVEVAN_ComnLib.Sys_GetSystemDate_YMD(), pageTexts)
                   Assert.Contains(BRAVEVAN_ComnLib.m_CurrentUserName, pageTexts)
                   ' Checks that the date placeholder itself is gone, not merely that some date
                   ' was added beside it.
                   Assert.DoesNotContain("<<绘图日期>>", pageTexts)
                   ' Single throws unless the layout holds exactly one map frame. That frame must
                   ' carry the sample map's one layer and a clip geometry.
                   Dim frame As IMapFrame = Elements(Layout(view)).OfType(Of IMapFrame)().Single()
                   Assert.Equal(1, frame.Map.LayerCount)
                   Assert.NotNull(frame.Map.ClipGeometry)
                   Finish(view, script)
               End Sub)
    End Sub

    <Fact>
    Public Sub PrintPreview_WithoutPrintRegion_AsksForOne()
        Ui.Run(Sub()
                   Dim map As BRAVEVAN_Map = StartUp.CreateSampleMap()
                   ' With no print region, the view shows one message, answered OK by the script.
                   ' No frmPrintSelect handler is registered, and the page ends up showing 1:500
                   ' instead of a chosen scale.
                   map.DefinedRegion = Nothing
                   Dim script As DialogScript = New DialogScript().Answer(DialogResult.OK)
                   Dim view As FrmPrintView = OpenView(script, map)
                   ' Comparing the whole message list also proves that no other message box
                   ' appeared.
                   Assert.Equal({"请先定义打印范围！"}, script.Messages)
                   Assert.Contains("1:500", Texts(Layout(view)))
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>The suggested scale keeps "00" endings and turns any other last two digits into "50".</summary>
    <Fact>
    Public Sub PrintPreview_SuggestsAScaleEndingIn50Or00()
        Ui.Run(Sub()
                   Dim map As BRAVEVAN_Map = StartUp.CreateSampleMap()
                   Dim shown As String = Nothing, current As Double
                   Dim script As New DialogScript
                   script.On(Of frmPrintSelect)(Sub(f)
                                                    shown = Ctl(Of ComboBox)(f, "cboPrintScale").Text
                                                    ' The map scale is read while the dialog is open.
                                                    ' Cancel then closes the dialog without any template
                                                    ' dialog following.
                                                    current = map.UpdateMapScale
                                                    Ctl(Of Button)(f, "btnCancel").PerformClick()
                                                End Sub)
                   Dim view As FrmPrintView = OpenView(script, map)
                   Dim digits As String = current.ToString("#")
                   ' Worked example: a scale of 1234.6 formats with "#" as "1235". It does not end
                   ' in "00", so its last two digits are replaced and the expected text is "1250".
                   ' A scale of 1300 stays "1300". A one-digit result such as "7" gives
                   ' Math.Max(0, -1) = 0 kept characters, and so "50".
                   Dim expected As String = If(digits.EndsWith("00"), digits, digits.Substring(0, Math.Max(0, digits.Length - 2)) & "50")
                   Assert.Equal(expected, shown)
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>Enter in the print selection accepts it, as OK does.</summary>
    <Fact>
    Public Sub PrintPreview_EnterAcceptsTheSelection()
        Ui.Run(Sub()
                   Dim script As New DialogScript
                   script.On(Of frmPrintSelect)(Sub(f)
                                                    Ctl(Of ComboBox)(f, "cboPrintScale").Text = "1000"
                                                    Ctl(Of RadioButton)(f, "rdoTemplate").Checked = True
                                                    ' Enter is sent to the combo box, not to the OK
                                                    ' button, so only the form's key handling can accept
                                                    ' the selection.
                                                    PressEnter(Ctl(Of ComboBox)(f, "cboPrintScale"))
                                                End Sub).On(Of frmPrintTemplate)(Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
                   Dim view As FrmPrintView = OpenView(script)
                   Assert.Contains("1:1000", Texts(Layout(view)))
                   Finish(view, script)
               End Sub)
    End Sub

    <Fact>
    Public Sub Print_SendsAJobToThePdfQueue()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   ' A print queue named "PDF" must exist on the machine running the test;
                   ' NewPdfFiles looks where cups-pdf writes its output.
                   Layout(view).Printer.Paper.PrinterName = "PDF"
                   ' Counting from one second before the press lets a PDF whose timestamp falls in
                   ' that earlier second still count.
                   Dim started As DateTime = DateTime.Now.AddSeconds(-1)
                   Press(view, "Print")
                   Dim until As DateTime = DateTime.Now.AddSeconds(30)
                   ' Polls with Pump(500) until a new PDF shows up or 30 seconds pass. Printing is
                   ' handed to the queue, so the file appears some time after the press returns.
                   While NewPdfFiles(started).Count = 0 AndAlso DateTime.Now < until
                       Pump(500)
                   End While
                   Assert.NotEmpty(NewPdfFiles(started))
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>PDF files cups-pdf wrote since a moment: in the job owner's ~/PDF, or ANONYMOUS for anonymous jobs.</summary>
    Private Shared Function NewPdfFiles(ByVal since As DateTime) As List(Of String)
        Dim dirs() As String = {Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF"), "/var/spool/cups-pdf/ANONYMOUS"}
        ' Folders that do not exist are skipped before listing, so a missing ~/PDF or spool folder
        ' is not an error. Any PDF written since the given moment counts, whichever job wrote it.
        Return dirs.Where(AddressOf Directory.Exists).SelectMany(Function(d) Directory.GetFiles(d, "*.pdf")).Where(Function(f) File.GetLastWriteTime(f) >= since).ToList()
    End Function

    <Fact>
    Public Sub PrintSetup_AppliesPrinterPaperFormAndOrientation()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim printers As New List(Of String)
                   ' Registered only after the view is open, because frmPrintSetup is opened by
                   ' the PrintSetup button pressed below, not during Load.
                   script.On(Of frmPrintSetup)(Sub(f)
                                                   Dim cbo As ComboBox = Ctl(Of ComboBox)(f, "cboPrinterName")
                                                   printers.AddRange(cbo.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
                                                   cbo.SelectedItem = "PDF"
                                                   Ctl(Of CheckBox)(f, "chkSameAsPrinter").Checked = False
                                                   ' Setting SelectedIndex to the enum value assumes
                                                   ' that the combo's items are listed in
                                                   ' esriPageFormID order.
                                                   Ctl(Of ComboBox)(f, "cboMapPageSize").SelectedIndex = esriPageFormID.esriPageFormA3
                                                   Ctl(Of RadioButton)(f, "rdoMapPageLandscape").PerformClick()
                                                   Ctl(Of Button)(f, "btnOK").PerformClick()
                                               End Sub)
                   Press(view, "PrintSetup")
                   Assert.Contains("PDF", printers)
                   Assert.Equal(esriPageFormID.esriPageFormA3, CType(Layout(view).Page.FormID, esriPageFormID))
                   ' An orientation of 2 is landscape, matching the landscape radio button clicked
                   ' in the dialog.
                   Assert.Equal(2S, CShort(Layout(view).Page.Orientation))
                   Assert.Equal("PDF", Layout(view).Printer.Paper.PrinterName)
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>A custom size typed in inches is converted when the unit changes to centimetres, then applied.</summary>
    <Fact>
    Public Sub PrintSetup_CustomSizeFollowsTheUnit()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim length As String = Nothing, width As String = Nothing
                   script.On(Of frmPrintSetup)(Sub(f)
                                                   Ctl(Of CheckBox)(f, "chkSameAsPrinter").Checked = False
                                                   Ctl(Of ComboBox)(f, "cboMapPageSize").SelectedIndex = esriPageFormID.esriPageFormCUSTOM
                                                   ' The test treats unit index 0 as inches and index 1
                                                   ' as centimetres, going by the values it expects
                                                   ' after the switch.
                                                   Ctl(Of ComboBox)(f, "cboMapPageUnit").SelectedIndex = 0
                                                   Ctl(Of TextBox)(f, "txtMapPageLength").Text = "10"
                                                   Ctl(Of TextBox)(f, "txtMapPageWidth").Text = "5"
                                                   ' Switching the unit converts the typed values: 10
                                                   ' inches × 2.54 = 25.4 cm for the length, and 5
                                                   ' inches × 2.54 = 12.7 cm for the width.
                                                   Ctl(Of ComboBox)(f, "cboMapPageUnit").SelectedIndex = 1
                                                   length = Ctl(Of TextBox)(f, "txtMapPageLength").Text
                                                   width = Ctl(Of TextBox)(f, "txtMapPageWidth").Text
                                                   Ctl(Of Button)(f, "btnOK").PerformClick()
                                               End Sub)
                   Press(view, "PrintSetup")
                   ' Assert.Equal's third argument is the number of decimal places compared, here
                   ' 6.
                   Assert.Equal(25.4, Convert.ToDouble(length), 6)
                   Assert.Equal(12.7, Convert.ToDouble(width), 6)
                   Dim w, h As Double
                   Layout(view).Page.QuerySize(w, h)
                   Assert.Equal(esriPageFormID.esriPageFormCUSTOM, CType(Layout(view).Page.FormID, esriPageFormID))
                   Assert.Equal(esriUnits.esriCentimeters, Layout(view).Page.Units)
                   ' The page's width comes from the width box (12.7) and its height from the
                   ' length box (25.4), now in centimetres.
                   Assert.Equal(12.7, w, 6)
                   Assert.Equal(25.4, h, 6)
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>The template dialog lists both sets, adds a file to the custom set (a second add of the same name asks
    ''' before replacing), deletes it again, and opens the chosen general template.</summary>
    <Fact>
    Public Sub Templates_ListAddDeleteAndChoose()
        Ui.Run(Sub()
                   Dim source As String = Path.Combine(Path.GetTempPath(), "测试模板.mxt")
                   ' Removes any copy left in the Custom set so that the first add succeeds
                   ' without asking to replace. File.Delete does not fail when the file is
                   ' missing.
                   File.Delete(Templates("Custom", "测试模板.mxt"))
                   File.Copy(Templates("default.mxt"), source, True)
                   Dim general As New List(Of String), customAfterAdd As New List(Of String), customAfterDelete As New List(Of String)
                   Dim chosen As String = Nothing
                   Dim script As New DialogScript
                   script.On(Of frmPrintSelect)(Sub(f) Ctl(Of Button)(f, "btnOK").PerformClick())
                   script.On(Of frmPrintTemplate)(Sub(f)
                                                      general.AddRange(Ctl(Of ListBox)(f, "lstGeneral").Items.Cast(Of String)())
                                                      Dim tabs As TabControl = Ctl(Of TabControl)(f, "TabControl1")
                                                      ' Tab 2 holds the add controls, tab 1 the custom
                                                      ' list and tab 0 the general list, going by the
                                                      ' controls this test uses on each.
                                                      tabs.SelectedIndex = 2
                                                      Ctl(Of TextBox)(f, "txtFileName").Text = source
                                                      Ctl(Of RadioButton)(f, "rdoCustom").Checked = True
                                                      Ctl(Of Button)(f, "btnAddToTemplate").PerformClick()
                                                      ' The second add of the same file finds it already
                                                      ' in the Custom set and asks before replacing. The
                                                      ' script answers No, so the existing copy stays.
                                                      Ctl(Of Button)(f, "btnAddToTemplate").PerformClick()
                                                      customAfterAdd.AddRange(Ctl(Of ListBox)(f, "lstCustom").Items.Cast(Of String)())
                                                      tabs.SelectedIndex = 1
                                                      Ctl(Of ListBox)(f, "lstCustom").SelectedItem = "测试模板.mxt"
                                                      Dim menu As ContextMenuStrip = Ctl(Of ListBox)(f, "lstCustom").ContextMenuStrip
                                                      ' The context menu is shown so that its first item,
                                                      ' the delete command, can be clicked. The
                                                      ' confirmation it raises is answered Yes.
                                                      menu.Show(Ctl(Of ListBox)(f, "lstCustom"), New Drawing.Point(5, 5))
                                                      menu.Items(0).PerformClick()
                                                      customAfterDelete.AddRange(Ctl(Of ListBox)(f, "lstCustom").Items.Cast(Of String)())
                                                      tabs.SelectedIndex = 0
                                                      Dim lst As ListBox = Ctl(Of ListBox)(f, "lstGeneral")
                                                      ' Chooses the last general template, so the template
                                                      ' loaded at the end must be that file and not
                                                      ' default.mxt.
                                                      lst.SelectedIndex = lst.Items.Count - 1
                                                      chosen = CStr(lst.SelectedItem)
                                                      Ctl(Of Button)(f, "btnOK").PerformClick()
                                                  End Sub)
                   ' The answers are used in message order: OK for the success notice, No for the
                   ' replace question, Yes for the delete confirmation. The expected message list
                   ' below follows the same order.
                   script.Answer(DialogResult.OK).Answer(DialogResult.No).Answer(DialogResult.Yes)
                   Dim view As FrmPrintView = OpenView(script)
                   Assert.Equal("", String.Join(vbLf, script.Errors))
                   Assert.NotEmpty(general)
                   Assert.Contains("测试模板.mxt", customAfterAdd)
                   Assert.DoesNotContain("测试模板.mxt", customAfterDelete)
                   Assert.False(File.Exists(Templates("Custom", "测试模板.mxt")))
                   Assert.Equal({"打印模板添加成功！", "目标文件已经存在，是否替换？", "确认删除打印模板？" & vbCrLf & "测试模板.mxt"}, script.Messages)
                   ' Both paths go through GetFullPath so that relative or differently joined
                   ' paths compare equal.
                   Assert.Equal(Path.GetFullPath(Templates("General", chosen)), Path.GetFullPath(Manager(view).MapDocument.DocumentFilename))
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>A file added to the set it already lies in, the replacement confirmed, stays there.</summary>
    <Fact>
    Public Sub Templates_AddAFileAlreadyInItsSet()
        Ui.Run(Sub()
                   ' The file is placed inside the General set itself, so adding it to General
                   ' targets the same path. This raises the replace question before the success
                   ' message.
                   Dim target As String = Templates("General", "测试通用.mxt")
                   File.Copy(Templates("default.mxt"), target, True)
                   Dim script As New DialogScript
                   script.On(Of frmPrintTemplate)(Sub(f)
                                                      Ctl(Of TabControl)(f, "TabControl1").SelectedIndex = 2
                                                      Ctl(Of TextBox)(f, "txtFileName").Text = target
                                                      Ctl(Of RadioButton)(f, "rdoGeneral").Checked = True
                                                      Ctl(Of Button)(f, "btnAddToTemplate").PerformClick()
                                                      Ctl(Of Button)(f, "btnCancel").PerformClick()
                                                  End Sub).Answer(DialogResult.Yes).Answer(DialogResult.OK)
                   Try
                       Using dlg As New frmPrintTemplate
                           dlg.ShowDialog()
                       End Using
                       Assert.Equal({"目标文件已经存在，是否替换？", "打印模板添加成功！"}, script.Messages)
                       Assert.True(File.Exists(target))
                   Finally
                       ' The temporary template is deleted even when an assertion fails, so it
                       ' does not show up in the General list of later tests.
                       File.Delete(target)
                       script.Dispose()
                   End Try
               End Sub)
    End Sub

    ''' <summary>With the General set empty and templates in the Custom set, the dialog opens without an error.</summary>
    <Fact>
    Public Sub Templates_OpenWithAnEmptyGeneralSet()
        Ui.Run(Sub()
                   Dim aside As String = Templates(Path.GetRandomFileName())
                   Dim custom As String = Templates("Custom", "测试模板.mxt")
                   ' The real General folder is moved aside under a random name and an empty one
                   ' takes its place. The Finally block swaps them back.
                   Directory.Move(Templates("General"), aside)
                   Directory.CreateDirectory(Templates("General"))
                   File.Copy(Templates("default.mxt"), custom, True)
                   Dim script As New DialogScript
                   script.On(Of frmPrintTemplate)(Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
                   Try
                       Using dlg As New frmPrintTemplate
                           dlg.ShowDialog()
                       End Using
                       Assert.Empty(script.Messages)
                   Finally
                       File.Delete(custom)
                       ' Directory.Delete without recursion needs the substitute General folder to
                       ' still be empty when the test ends.
                       Directory.Delete(Templates("General"))
                       Directory.Move(aside, Templates("General"))
                       script.Dispose()
                   End Try
               End Sub)
    End Sub

    ''' <summary>New, Save As (a file the template dialog can open), Save, Close; a map document opened and saved.</summary>
    <Fact>
    Public Sub Templates_NewSaveAsSaveCloseAndMapDocument()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim mgr As BRAVEVAN_PrintMgr = Manager(view)
                   Dim target As String = Path.Combine(Path.GetTempPath(), "另存模板.mxt")
                   File.Delete(target)

                   mgr.NewTemplate()
                   ' A new template starts with the 1:500 scale text, not the 1:1000 chosen when
                   ' the view opened.
                   Assert.Contains("1:500", Texts(Layout(view)))
                   ' The file name is given without an extension. The next assertion expects the
                   ' saved template at the .mxt path.
                   script.FileName(Path.ChangeExtension(target, Nothing)).Answer(DialogResult.OK)
                   mgr.SaveAsTemplate()
                   Assert.True(Layout(view).CheckMxFile(target))
                   Assert.Equal(Path.GetFullPath(target), Path.GetFullPath(mgr.MapDocument.DocumentFilename))

                   ' Edits the scale text in place, so the later reload can prove that
                   ' SaveTemplate wrote into the same file.
                   Elements(Layout(view)).OfType(Of ITextElement)().First(Function(t) t.Text = "1:500").Text = "1:2000"
                   script.Answer(DialogResult.OK)
                   mgr.SaveTemplate()
                   ' The saved file is read back through a separate MapDocument, so the check does
                   ' not depend on what the view still holds in memory.
                   Dim doc As IMapDocument = New MapDocument
                   doc.Open(target, "")
                   Assert.Contains("1:2000", TextsOf(doc.PageLayout))

                   mgr.CloseTemplate()
                   ' Closing a template brings the manager back to default.mxt.
                   Assert.EndsWith("default.mxt", mgr.MapDocument.DocumentFilename)

                   Dim mxd As String = Path.Combine(Path.GetTempPath(), "地图文档.mxd")
                   ' The saved template is copied under an .mxd name, and opening it as a map
                   ' document must show the 1:2000 text saved above.
                   File.Copy(target, mxd, True)
                   mgr.OpenMapDocument(mxd)
                   Assert.Contains("1:2000", Texts(Layout(view)))
                   script.Answer(DialogResult.OK)
                   mgr.SaveMapDocument()
                   ' Two template-save notices (Save As, then Save) and one map-document save
                   ' notice, in that order.
                   Assert.Equal({"打印模板保存成功!", "打印模板保存成功!", "保存成功！"}, script.Messages)
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>
    ''' Walks the graphics container directly, without selecting anything, so it works on a page
    ''' layout that has no control. Reset is needed before the first Next.
    ''' </summary>
    Private Shared Function TextsOf(ByVal pageLayout As IPageLayout) As List(Of String)
        Dim result As New List(Of String)
        Dim gc As IGraphicsContainer = CType(pageLayout, IGraphicsContainer)
        gc.Reset()
        Dim e As IElement = gc.Next()
        While e IsNot Nothing
            If TypeOf e Is ITextElement Then result.Add(CType(e, ITextElement).Text)
            e = gc.Next()
        End While
        Return result
    End Function

    ''' <summary>A template file that the engine does not accept is refused with a message; the layout stays.</summary>
    <Fact>
    Public Sub Templates_RefuseAnInvalidTemplateFile()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim defaultFile As String = Templates("default.mxt")
                   ' The original bytes are kept so that the Finally block can restore default.mxt
                   ' even if CloseTemplate throws.
                   Dim saved() As Byte = File.ReadAllBytes(defaultFile)
                   Try
                       ' Overwrites default.mxt with plain text. CloseTemplate, which loads
                       ' default.mxt, must then refuse it with a message.
                       File.WriteAllText(defaultFile, "not a template")
                       script.Answer(DialogResult.OK)
                       Manager(view).CloseTemplate()
                   Finally
                       File.WriteAllBytes(defaultFile, saved)
                   End Try
                   Assert.Equal({"非法的打印模板文件！"}, script.Messages)
                   ' The page still shows the scale from the opening, proving the refused file did
                   ' not replace the layout.
                   Assert.Contains("1:1000", Texts(Layout(view)))
                   Finish(view, script)
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportJpg_WritesAJpegOfTheLayout()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim target As String = Path.Combine(Path.GetTempPath(), "layout.jpg")
                   File.Delete(target)
                   ' The scripted file name answers the save dialog that the export opens.
                   script.FileName(target)
                   Press(view, "ExportJPG")
                   Dim bytes() As Byte = File.ReadAllBytes(target)
                   ' Every JPEG file starts with the bytes FF D8. They are widened to Short so
                   ' that both arrays have the same element type.
                   Assert.Equal({&HFFS, &HD8S}, {CShort(bytes(0)), CShort(bytes(1))})
                   Using img As Drawing.Image = Drawing.Image.FromFile(target)
                       ' Larger than 100 pixels each way, so a blank or tiny bitmap does not pass.
                       Assert.True(img.Width > 100 AndAlso img.Height > 100)
                   End Using
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>Add Text places a new element where the page is clicked; Modify Text on it edits that element.</summary>
    <Fact>
    Public Sub AddText_ThenModifyText()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim layoutCtl As AxPageLayoutControl = Layout(view)
                   Dim shownText As String = Nothing
                   script.On(Of frmInputText)(Sub(f)
                                                  Ctl(Of TextBox)(f, "txtInputText").Text = "新增文字"
                                                  Dim fonts As ComboBox = Ctl(Of ComboBox)(f, "cboFont")
                                                  ' Picks the first font only when none is selected,
                                                  ' so an existing default choice is kept.
                                                  If fonts.SelectedIndex < 0 Then fonts.SelectedIndex = 0
                                                  Ctl(Of Button)(f, "btnOK").PerformClick()
                                              End Sub)
                   Press(view, "AddText")
                   ' Add Text is a tool: the dialog opens on the click, and the element is placed
                   ' at the clicked point.
                   ClickLayout(layoutCtl, 200, 200)
                   Assert.Contains("新增文字", Texts(layoutCtl))

                   script.On(Of frmInputText)(Sub(f)
                                                  shownText = Ctl(Of TextBox)(f, "txtInputText").Text
                                                  Ctl(Of TextBox)(f, "txtInputText").Text = "修改文字"
                                                  Ctl(Of Button)(f, "btnOK").PerformClick()
                                              End Sub)
                   Press(view, "ModifyText")
                   ' Clicking the same point lets Modify Text find the element just added.
                   ClickLayout(layoutCtl, 200, 200)
                   ' The dialog must open holding the element's current text, and OK must replace
                   ' that text rather than add a second element.
                   Assert.Equal("新增文字", shownText)
                   Assert.Contains("修改文字", Texts(layoutCtl))
                   Assert.DoesNotContain("新增文字", Texts(layoutCtl))
                   Finish(view, script)
               End Sub)
    End Sub

    ''' <summary>The text dialog opened with no element makes one with the typed text.</summary>
    <Fact>
    Public Sub AddText_DialogWithoutAnElementMakesOne()
        Ui.Run(Sub()
                   Dim script As New DialogScript
                   script.On(Of frmInputText)(Sub(f)
                                                  Ctl(Of TextBox)(f, "txtInputText").Text = "新增文字"
                                                  Ctl(Of Button)(f, "btnOK").PerformClick()
                                              End Sub)
                   ' Opened with no element and no hook. The dialog must then create a text
                   ' element itself, reachable through TextElement after OK.
                   Using dlg As New frmInputText(Nothing, Nothing)
                       Assert.Equal(DialogResult.OK, dlg.ShowDialog())
                       Assert.Equal("新增文字", dlg.TextElement.Text)
                   End Using
                   Assert.Empty(script.Messages)
                   script.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub Legend_ThenFinishPrintView()
        Ui.Run(Sub()
                   Dim script As DialogScript = SelectScale(New DialogScript)
                   Dim view As FrmPrintView = OpenView(script)
                   Dim mgr As BRAVEVAN_PrintMgr = Manager(view)
                   mgr.AddLegend()
                   ' Single requires exactly one surround frame after AddLegend, so a second
                   ' legend would fail the test.
                   Dim legend As IMapSurroundFrame = Elements(Layout(view)).OfType(Of IMapSurroundFrame)().Single()
                   Assert.Equal("图例", legend.MapSurround.Name)
                   mgr.FinishPrintView()
                   ' FinishPrintView must leave no elements at all on the page, the map frame
                   ' included.
                   Assert.Empty(Elements(Layout(view)))
                   Finish(view, script)
               End Sub)
    End Sub

End Class
