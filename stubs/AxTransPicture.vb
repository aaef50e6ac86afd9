' Stand-in for the TransPicture ActiveX control (AxTransPicture.AxTransPictureCtl), a COM control
' that is not to be had on this machine. It keeps only what the boards use: the designer's
' OcxState, ContainingControl and ISupportInitialize, and the MouseDownEvent, MouseMoveEvent and
' MouseUpEvent events, raised from the real mouse with the VB6 button codes (1 left, 2 right,
' 4 middle). The tile pictures lived in the missing OcxState: each tile is a blank placeholder.
Namespace Global.AxTransPicture

    Public Class __TransPictureCtl_MouseDownEvent
        Public button As Short
        Public Sub New(ByVal button As Short)
            Me.button = button
        End Sub
    End Class

    Public Class __TransPictureCtl_MouseMoveEvent
        Public button As Short
        Public Sub New(ByVal button As Short)
            Me.button = button
        End Sub
    End Class

    Public Class __TransPictureCtl_MouseUpEvent
        Public button As Short
        Public Sub New(ByVal button As Short)
            Me.button = button
        End Sub
    End Class

    Public Class AxTransPictureCtl
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Public Event MouseDownEvent(ByVal sender As Object, ByVal e As __TransPictureCtl_MouseDownEvent)
        Public Event MouseMoveEvent(ByVal sender As Object, ByVal e As __TransPictureCtl_MouseMoveEvent)
        Public Event MouseUpEvent(ByVal sender As Object, ByVal e As __TransPictureCtl_MouseUpEvent)

        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public Property ContainingControl As System.Windows.Forms.ContainerControl

        Public Sub New()
            BackColor = System.Drawing.Color.White
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ' The VB6 code of a button set: 1 left, 2 right, 4 middle, added together.
        Private Shared Function VB6Button(ByVal buttons As System.Windows.Forms.MouseButtons) As Short
            Dim code As Short = 0
            If (buttons And System.Windows.Forms.MouseButtons.Left) <> 0 Then code += 1S
            If (buttons And System.Windows.Forms.MouseButtons.Right) <> 0 Then code += 2S
            If (buttons And System.Windows.Forms.MouseButtons.Middle) <> 0 Then code += 4S
            Return code
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent MouseDownEvent(Me, New __TransPictureCtl_MouseDownEvent(VB6Button(e.Button)))
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)
            RaiseEvent MouseMoveEvent(Me, New __TransPictureCtl_MouseMoveEvent(VB6Button(e.Button)))
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseUp(e)
            RaiseEvent MouseUpEvent(Me, New __TransPictureCtl_MouseUpEvent(VB6Button(e.Button)))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawRectangle(System.Drawing.Pens.Gray, 0, 0, Width - 1, Height - 1)
        End Sub
    End Class

End Namespace
