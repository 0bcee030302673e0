' A dialog that edits an ArcObjects text element's text, font, size, color, bold/italic/underline,
' horizontal alignment, leading and character spacing. The constructor stores the element and the
' page layout control. On load, the controls are filled from an existing element. ApplySettings
' writes the controls back, creating a TextElementClass when none was passed in; Apply also
' redraws the layout. Vertical alignment has no control: it is read into m_VerAlign on load and
' written back unchanged.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices

Namespace Print
''' <summary>
''' Edits the text element passed in, in place; TextElement returns that same reference. With none
''' passed in, OK or Apply makes a new one, which TextElement then returns.
''' </summary>
Public Class frmInputText

    ''' <summary>
    ''' Reassigning this field does not reach the caller's variable even though the constructor
    ''' takes it ByRef, so a caller that passed Nothing must read TextElement afterwards.
    ''' </summary>
    Private m_TextElement As ITextElement
    Private m_PrintMap As AxPageLayoutControl
    ''' <summary>
    ''' Holds the vertical alignment captured on load so ApplySettings can restore it. If no element
    ''' was passed in, it keeps the enum's default value.
    ''' </summary>
    Private m_VerAlign As esriTextHorizontalAlignment

    Public Sub New(ByRef textelement As ITextElement, ByVal printmap As AxPageLayoutControl)

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化。
        m_TextElement = textelement
        m_PrintMap = printmap

    End Sub

    ''' <summary>
    ''' Read by the caller after OK or Apply to get the element, which may have been newly created
    ''' by ApplySettings.
    ''' </summary>
    Public ReadOnly Property TextElement() As ITextElement
        Get
            Return m_TextElement
        End Get
    End Property

    ''' <summary>
    ''' The swatch's BackColor is the only place the chosen color is kept; ApplySettings and the
    ''' load code both go through it.
    ''' </summary>
    Private Sub picText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picText.Click
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            picText.BackColor = ColorDialog1.Color
        End If
    End Sub

    ''' <summary>
    ''' Makes the alignment buttons act as one exclusive group; clicking Right, for example, pushes
    ''' index 2 and clears 0, 1 and 3. The index order 0 Left, 1 Center, 2 Right, 3 Full must match
    ''' ApplySettings and the load code.
    ''' </summary>
    Private Sub tblAlign_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tblAlign.ButtonClick
        Select Case e.Button.Tag.ToString
            Case "Left"
                e.Button.Pushed = True
                tblAlign.Buttons(1).Pushed = False
                tblAlign.Buttons(2).Pushed = False
                tblAlign.Buttons(3).Pushed = False
            Case "Right"
                e.Button.Pushed = True
                tblAlign.Buttons(0).Pushed = False
                tblAlign.Buttons(1).Pushed = False
                tblAlign.Buttons(3).Pushed = False
            Case "Center"
                e.Button.Pushed = True
                tblAlign.Buttons(2).Pushed = False
                tblAlign.Buttons(0).Pushed = False
                tblAlign.Buttons(3).Pushed = False
            Case "Full"
                e.Button.Pushed = True
                tblAlign.Buttons(1).Pushed = False
                tblAlign.Buttons(2).Pushed = False
                tblAlign.Buttons(0).Pushed = False
        End Select

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ApplySettings()
    End Sub

    ''' <summary>
    ''' The refresh lets the change show on the layout while the dialog stays open; OK skips it.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ApplySettings()
        m_PrintMap.Refresh()
    End Sub

    ''' <summary>
    ''' Each call builds a fresh TextSymbol carrying only leading and spacing and assigns it before
    ''' the ISymbolCollectionElement setters run, so the remaining settings land on the new symbol
    ''' rather than being replaced by it.
    ''' </summary>
    Public Sub ApplySettings()
        Try
            If m_TextElement Is Nothing Then m_TextElement = New TextElementClass()
            Dim p_Color As IRgbColor = New RgbColor
            Dim p_FormattedTextSymbol As IFormattedTextSymbol = New TextSymbol
            Dim p_SymbolCollElement As ISymbolCollectionElement = TryCast(m_TextElement, ISymbolCollectionElement)

            p_FormattedTextSymbol.Leading = Convert.ToDouble(numLeading.Value)
            p_FormattedTextSymbol.CharacterSpacing = Convert.ToDouble(numCharacter.Value)

            m_TextElement.Symbol = p_FormattedTextSymbol
            p_SymbolCollElement.Text = Me.txtInputText.Text
            ' A null SelectedItem (no font selected) or a non-numeric size throws here, after text
            ' and symbol are already set. The handler below then leaves the element partly
            ' updated.
            p_SymbolCollElement.FontName = cboFont.SelectedItem.ToString
            p_SymbolCollElement.Size = Convert.ToDouble(cboSize.Text)

            ' Only the red, green and blue bytes are copied; the swatch's alpha is dropped.
            p_Color.Red = picText.BackColor.R
            p_Color.Green = picText.BackColor.G
            p_Color.Blue = picText.BackColor.B
            p_SymbolCollElement.Color = p_Color

            p_SymbolCollElement.Bold = tblFontStyle.Buttons(0).Pushed
            p_SymbolCollElement.Italic = tblFontStyle.Buttons(1).Pushed
            p_SymbolCollElement.Underline = tblFontStyle.Buttons(2).Pushed

            ' If no button is pushed, the alignment stays as it stood after the new symbol was
            ' assigned.
            If tblAlign.Buttons(0).Pushed = True Then
                p_SymbolCollElement.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
            ElseIf tblAlign.Buttons(1).Pushed = True Then
                p_SymbolCollElement.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
            ElseIf tblAlign.Buttons(2).Pushed = True Then
                p_SymbolCollElement.HorizontalAlignment = esriTextHorizontalAlignment.esriTHARight
            ElseIf tblAlign.Buttons(3).Pushed = True Then
                p_SymbolCollElement.HorizontalAlignment = esriTextHorizontalAlignment.esriTHAFull
            End If

            p_SymbolCollElement.VerticalAlignment = m_VerAlign
        Catch ex As Exception
            MessageBox.Show("位于函数：ApplySettings" & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub frmInputText_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Every installed family name is listed, so the font lookup below compares against
            ' these exact strings.
            For Each p_FontFamily As FontFamily In FontFamily.Families
                cboFont.Items.Add(p_FontFamily.Name)
            Next
            cboFont.Text = "宋体"
            ' For a new element, selecting index 1 takes over from the text set just above.
            If m_TextElement Is Nothing Then
                If cboFont.Items.Count > 0 Then
                    cboFont.SelectedIndex = 1
                End If
            Else
                Me.txtInputText.Text = m_TextElement.Text
                Dim p_FormatedTextSymbol As IFormattedTextSymbol = TryCast(m_TextElement.Symbol, IFormattedTextSymbol)
                Dim p_SymbolCollElement As ISymbolCollectionElement = TryCast(m_TextElement, ISymbolCollectionElement)

                ' A symbol color that is not RGB makes p_Color Nothing. The next line then throws,
                ' and the rest of loading is skipped.
                Dim p_Color As IRgbColor = TryCast(p_FormatedTextSymbol.Color, IRgbColor)
                picText.BackColor = Drawing.Color.FromArgb(p_Color.Red, p_Color.Green, p_Color.Blue)

                ' Matching is by exact name; if nothing matches, no item is selected and only the
                ' text set above is shown.
                For i As Integer = 0 To cboFont.Items.Count - 1
                    If cboFont.Items.Item(i).ToString = p_SymbolCollElement.FontName Then
                        cboFont.SelectedIndex = i
                        Exit For
                    End If
                Next

                m_VerAlign = p_SymbolCollElement.VerticalAlignment
                ' Maps the element's alignment onto the same button indices as
                ' tblAlign_ButtonClick; any other value leaves the buttons as designed.
                Select Case p_SymbolCollElement.HorizontalAlignment
                    Case esriTextHorizontalAlignment.esriTHALeft
                        tblAlign.Buttons(0).Pushed = True
                        tblAlign.Buttons(1).Pushed = False
                        tblAlign.Buttons(2).Pushed = False
                        tblAlign.Buttons(3).Pushed = False

                    Case esriTextHorizontalAlignment.esriTHARight
                        tblAlign.Buttons(2).Pushed = True
                        tblAlign.Buttons(1).Pushed = False
                        tblAlign.Buttons(0).Pushed = False
                        tblAlign.Buttons(3).Pushed = False

                    Case esriTextHorizontalAlignment.esriTHACenter
                        tblAlign.Buttons(1).Pushed = True
                        tblAlign.Buttons(0).Pushed = False
                        tblAlign.Buttons(2).Pushed = False
                        tblAlign.Buttons(3).Pushed = False

                    Case esriTextHorizontalAlignment.esriTHAFull
                        tblAlign.Buttons(3).Pushed = True
                        tblAlign.Buttons(1).Pushed = False
                        tblAlign.Buttons(2).Pushed = False
                        tblAlign.Buttons(0).Pushed = False

                End Select

                ' Indices 0, 1 and 2 mean bold, italic and underline, as in ApplySettings.
                tblFontStyle.Buttons(0).Pushed = p_SymbolCollElement.Bold
                tblFontStyle.Buttons(1).Pushed = p_SymbolCollElement.Italic
                tblFontStyle.Buttons(2).Pushed = p_SymbolCollElement.Underline


                cboSize.Text = p_SymbolCollElement.Size.ToString
                ' Convert.ToInt32 rounds half to even, so a spacing of 2.5 shows as 2 and 3.5 as
                ' 4. The rounded value is what ApplySettings writes back. A value outside the
                ' control's range throws and ends loading.
                numCharacter.Value = Convert.ToInt32(p_FormatedTextSymbol.CharacterSpacing)
                numLeading.Value = Convert.ToInt32(p_FormatedTextSymbol.Leading)

            End If

        Catch ex As Exception
            MessageBox.Show("位于函数：frmInputText_Load" & ex.Message, "打印", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

End Class
End Namespace
