' A dialog that gathers print choices into public fields the caller reads after it closes. The
' Load handler shows the caller's PrintScale in the scale combo box. OK copies the two radio
' buttons and the parsed scale back into the fields.
Namespace Print
Public Class frmPrintSelect

    Public SelectPrintType As ComnLib.BRAVEVAN_EnumPrintType = ComnLib.BRAVEVAN_EnumPrintType.NoPrint
    Public SelectTemplate As Boolean = False
    Public DefaultTemplate As Boolean = True
    ''' <summary>
    ''' Default of 500. Load shows it, and OK overwrites it with the parsed combo text.
    ''' </summary>
    Public PrintScale As Double = 500

    ''' <summary>
    ''' Shows the scale the caller suggested in PrintScale.
    ''' </summary>
    Private Sub frmPrintSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboPrintScale.Text = PrintScale.ToString()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        '------------------------------------------------------------------------------
        ' 方法名称：btnOK_Click
        ' 功能说明：按下应用按钮，响应用户提高的自定义的打印设置
        ' 输入参数：sender 类型Object
        '           e      类型System.EventArgs
        '
        ' 返 回 值：无
        '------------------------------------------------------------------------------
        Try

            SelectTemplate = rdoTemplate.Checked
            DefaultTemplate = rdoDefault.Checked
            PrintScale = Convert.ToDouble(cboPrintScale.Text)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("位于函数：ApplySettings" & ex.Message, "打印", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
End Namespace
