' Builds in code a fixed-size, screen-centred box whose only content is a label filling the client
' area. Callers set the message with SetWaitText. ControlBox is False, so the user cannot close
' the form and the caller must close it.
Namespace Print
''' <summary>
''' 等待窗体：耗时操作（如枚举打印机）期间显示一行提示文字。
''' </summary>
Public Class frmWait
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblWait As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        Me.lblWait = New System.Windows.Forms.Label
        Me.SuspendLayout()
        Me.lblWait.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblWait.Name = "lblWait"
        Me.ClientSize = New System.Drawing.Size(320, 60)
        Me.Controls.Add(Me.lblWait)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "frmWait"
        Me.Text = "请稍候"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' 设置提示文字
    ''' </summary>
    Public Sub SetWaitText(ByVal strText As String)
        Me.lblWait.Text = strText
    End Sub
End Class
End Namespace
