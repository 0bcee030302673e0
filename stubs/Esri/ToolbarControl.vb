' Stand-in for the GIS engine (ESRI.ArcGIS.ToolbarControl): the toolbar control of the print view,
' a plain WinForms control (no ActiveX host) that accepts the designer's OcxState and init calls.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace ESRI.ArcGIS.ToolbarControl

    Public Class AxToolbarControl
        Inherits Control
        Implements ISupportInitialize

        Private m_OcxState As AxHost.State

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = SystemColors.Control
        End Sub

        ''' <summary>Kept as given; the designer passes Nothing when the form has no saved state.</summary>
        Public Property OcxState() As AxHost.State
            Get
                Return m_OcxState
            End Get
            Set(ByVal value As AxHost.State)
                m_OcxState = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.Etched, Border3DSide.Bottom)
        End Sub
    End Class

End Namespace
