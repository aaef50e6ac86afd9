' Drags triangle61_6 across Panel1 while the left button is held and _mouseDown is set, moving it
' to the cursor's panel position. At the top or left edge, only the other axis follows the cursor,
' and the blocked coordinate moves one pixel inward.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle61_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_6.MouseMoveEvent
        ' Runs on every move, so merely hovering raises the control above its siblings.
        triangle61_6.BringToFront()

        ' Value 1 is the left button.
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is tested first, so at the top-left corner only X follows the cursor; Top 0
                ' gives Y 1.
                If triangle61_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    If True Then
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = triangle61_6.Top + 1
                        triangle61_6.Location = formNewPos
                        formPos = formNewPos
                    End If
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    If True Then
                        formNewPos.X = triangle61_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle61_6.Location = formNewPos
                        formPos = formNewPos
                    End If
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    If True Then
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle61_6.Location = formNewPos
                        formPos = formNewPos
                    End If
                    MouseCurrentPos = MouseNewPos
                    ' Only the free-drag branch repaints the form.
                    Refresh()
                End If
            End If
        End If
    End Sub
End Class
