' Lets the user drag nineteen controls, triangle55_4 through triangle58_4, with one MouseMoveEvent
' handler each; the handlers differ only in the control they name. Every handler reads the shared
' _mouseDown flag and the cursor position, converts that position into Panel1 client coordinates,
' and writes the result into the shared MouseNewPos, formNewPos, formPos and MouseCurrentPos
' fields before it places its control. A piece whose Top or Left is 1 or less is not placed at the
' pointer on that axis. Instead it is stepped one pixel back inward on each move event, and the
' top edge is checked first. Only moves that fall into the free branch repaint the form.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drags triangle55_4 while the left button is held and _mouseDown is True. A piece at or above
    ''' Top 1 is stepped down one pixel per move, and one at or left of Left 1 is stepped
    ''' right one pixel per move. Otherwise the piece goes straight to the pointer.
    ''' </summary>
    Private Sub triangle55_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_4.MouseMoveEvent
        ' This runs before the button and _mouseDown checks. Even moving over the piece with no
        ' button held lifts it above its siblings in the z-order.
        triangle55_4.BringToFront()
        ' Only a button value of exactly 1 goes on. Any other value, including no button, leaves
        ' the piece where it is.
        If e.button = 1 Then
            ' These handlers only read _mouseDown. While it is False, the handler does nothing
            ' beyond the BringToFront above.
            If _mouseDown Then
                ' The top check runs before the left check, so a piece touching both edges is
                ' pushed down first and is only pushed right on a later move, once its Top is past
                ' 1. Because the test is <=, a Top exactly equal to 1 still
                ' counts as touching the edge.
                If triangle55_4.Top <= 1 Then
                    ' The cursor comes from the global screen position, not from the event
                    ' arguments, and PointToClient turns it into Panel1 coordinates. With Panel1's
                    ' client origin at screen (100, 50), a cursor at (500, 300) becomes (400,
                    ' 250).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not come from the pointer here. It is the piece's own Top plus one, so
                    ' each mouse move nudges the piece one pixel down while X follows the pointer.
                    ' With a piece at Top 1, a move with the pointer at (320, 0) places it at
                    ' (320, 2), and the next event takes the Else branch.
                    formNewPos.Y = triangle55_4.Top + 1
                    triangle55_4.Location = formNewPos
                    ' formPos and MouseCurrentPos record the last placed location and the last
                    ' pointer point. Nothing in these handlers reads them back.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top edge. X is the piece's own Left plus one and Y
                    ' follows the pointer. With a piece at Left 1, a move with the pointer at
                    ' (0, 200) places it at (2, 200).
                    formNewPos.X = triangle55_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The pointer point becomes the piece's top-left corner. No grab offset is
                    ' kept, so the piece jumps until its corner sits under the cursor.
                    triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the form. The two edge branches move the piece
                    ' without calling Refresh.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule as triangle55_4, here to triangle55_5. The sender argument is
    ''' unused, so the handler has to name its own control on every line and in the Handles clause.
    ''' </summary>
    Private Sub triangle55_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_5.MouseMoveEvent
        triangle55_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top <= 1 also catches negative values. A piece at Top -10 climbs one pixel per
                ' move event, to -9, -8 and so on, and needs twelve events to reach Top 2 and
                ' leave this branch.
                If triangle55_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_5.Top + 1
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle55_6, following the same three-branch rule as the handlers above
    ''' it.
    ''' </summary>
    Private Sub triangle55_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_6.MouseMoveEvent
        triangle55_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle55_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X is taken from the pointer even in this branch, so it may itself be 1 or
                    ' less. The next event, with Top now above 1, then falls into the Left branch.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_6.Top + 1
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Assigning Location sets both coordinates in one step. The piece moves once
                    ' rather than through a separate Top change and Left change.
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle56_1. Only the named control differs from the handlers above.
    ''' </summary>
    Private Sub triangle56_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_1.MouseMoveEvent
        triangle56_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle56_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_1.Top + 1
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The free branch can itself put the piece on an edge. A pointer at (50, -10)
                    ' places the piece at (50, -10), and the following events go through the Top
                    ' branch until Top passes 1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle56_2, using the same one-pixel edge stepping as the others.
    ''' </summary>
    Private Sub triangle56_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_2.MouseMoveEvent
        triangle56_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle56_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_2.Top + 1
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_2.Left + 1
                    ' Y follows the pointer here without any check. A pointer at (0, -3) sets Top
                    ' to -3, and the next event is handled by the Top branch instead of this one.
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle56_3.
    ''' </summary>
    Private Sub triangle56_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_3.MouseMoveEvent
        triangle56_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle56_3.Top <= 1 Then
                    ' The correction is one pixel per event, not per distance moved. A slow drag
                    ' that raises many events leaves the edge sooner than a fast one that raises
                    ' few.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_3.Top + 1
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle56_4, identical in form to the handler for triangle55_4.
    ''' </summary>
    Private Sub triangle56_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_4.MouseMoveEvent
        triangle56_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle56_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_4.Top + 1
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only the top and left edges are handled. A pointer beyond Panel1's right or
                    ' bottom edge places the piece there with no correction.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle56_5.
    ''' </summary>
    Private Sub triangle56_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_5.MouseMoveEvent
        triangle56_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle56_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is a shared field. Every branch writes both X and Y before the
                    ' field is used, so no value carries over from another piece or an earlier
                    ' drag.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_5.Top + 1
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle56_6.
    ''' </summary>
    Private Sub triangle56_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_6.MouseMoveEvent
        triangle56_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The piece's position is tested before the pointer is read. The branch therefore
                ' depends on where the piece already is, not on where the cursor has moved to.
                If triangle56_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_6.Top + 1
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle57_1.
    ''' </summary>
    Private Sub triangle57_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_1.MouseMoveEvent
        triangle57_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle57_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_1.Top + 1
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Worked case: a piece at Left -4 with the pointer at (30, 120) goes to (-3,
                    ' 120). Five more events bring Left to 2, and only after that is the pointer X
                    ' used again.
                    formNewPos.X = triangle57_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle57_2.
    ''' </summary>
    Private Sub triangle57_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_2.MouseMoveEvent
        ' Called on each move event over the piece, not just once when a drag begins.
        triangle57_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle57_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_2.Top + 1
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle57_3.
    ''' </summary>
    Private Sub triangle57_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_3.MouseMoveEvent
        triangle57_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle57_3.Top <= 1 Then
                    ' The pointer is read even though only its X is used for placement here,
                    ' because MouseCurrentPos is also updated from it below.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_3.Top + 1
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle57_4.
    ''' </summary>
    Private Sub triangle57_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_4.MouseMoveEvent
        triangle57_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle57_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_4.Top + 1
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh forces an immediate repaint of the whole form and its children on
                    ' every free move, not just of the area the piece left.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle57_5.
    ''' </summary>
    Private Sub triangle57_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_5.MouseMoveEvent
        triangle57_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle57_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_5.Top + 1
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_5.Left + 1
                    ' This branch keeps the piece's own X plus one, so horizontal pointer movement
                    ' is ignored until Left rises above 1.
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle57_6.
    ''' </summary>
    Private Sub triangle57_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_6.MouseMoveEvent
        triangle57_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' In the Top branch X comes from the pointer. A piece at (-2, -2) whose pointer
                ' also stays left of 1 takes four events to reach Top 2, and only then can the
                ' Left branch correct X.
                If triangle57_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_6.Top + 1
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle58_1.
    ''' </summary>
    Private Sub triangle58_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_1.MouseMoveEvent
        triangle58_1.BringToFront()
        ' The button test is nested outside the _mouseDown test, so both must hold. A left-button
        ' move while _mouseDown is False does not move the piece.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle58_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_1.Top + 1
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle58_2.
    ''' </summary>
    Private Sub triangle58_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_2.MouseMoveEvent
        triangle58_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle58_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_2.Top + 1
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_2.Location = formNewPos
                    ' formPos receives the corrected location, not the pointer point, so after an
                    ' edge step the two fields differ. For example, formPos holds (2, 200) while
                    ' MouseCurrentPos holds (0, 200).
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle58_3.
    ''' </summary>
    Private Sub triangle58_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_3.MouseMoveEvent
        triangle58_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle58_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_3.Top + 1
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Nothing clamps the pointer point in this branch. Any cursor position,
                    ' including one outside Panel1, becomes the new location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle58_4, the last of the nineteen with the same three-branch layout.
    ''' </summary>
    Private Sub triangle58_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_4.MouseMoveEvent
        triangle58_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle58_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 is computed from the live control, so successive events add up.
                    ' Starting at Top 0, two events give 1 and then 2, and the third event places
                    ' the piece at the pointer.
                    formNewPos.Y = triangle58_4.Top + 1
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
End Class
