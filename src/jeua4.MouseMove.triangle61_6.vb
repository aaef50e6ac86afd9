' Drags triangle61_6 across Panel1 while the button value is 1 and _mouseDown is true, putting its
' top-left corner at the cursor's Panel1-relative point. At the top or left edge (coordinate 1 or
' less), that axis moves inward one pixel per event instead of following the cursor. Each move
' stores the location in formPos and the cursor point in MouseCurrentPos.
Option Strict Off
Option Explicit On

Imports AxTransPicture
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form

	Private Sub triangle61_6_MouseMoveEvent(eventSender As Object, eventArgs As __TransPictureCtl_MouseMoveEvent) Handles triangle61_6.MouseMoveEvent
		triangle61_6.BringToFront()
		If eventArgs.button = 1 Then
			If _mouseDown Then
                If triangle61_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, a Top of -3 becomes -2, so leaving the edge takes several move
                    ' events.
                    formNewPos.Y = triangle61_6.Top + 1
                    triangle61_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle61_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Away from both edges, the piece follows the cursor's position in Panel1 on both
                    ' axes.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the form.
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
