' Drags nineteen transparent-picture pieces, triangle30_3 through triangle33_3, across Panel1,
' with one MouseMove handler per piece and the same code in each. Every handler first raises its
' piece in the z-order. Only while the event reports the left button alone and the form-level
' _mouseDown flag is true does it read the cursor in Panel1's client coordinates and move the
' piece. A piece with Top at most 1 is nudged down one pixel while X follows the cursor; failing
' that, one with Left at most 1 is nudged right one pixel while Y follows; otherwise its top-left
' corner goes to the cursor and the form repaints. All handlers overwrite the same form fields
' MouseNewPos, formNewPos, formPos and MouseCurrentPos, so these hold whatever the last moved
' piece wrote.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    '-----------------------------------------------

    Private Sub triangle30_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_3.MouseMoveEvent
        ' Runs on every move event over the piece, before any button test, so simply hovering
        ' lifts this piece above its sibling controls; during a drag it keeps the moved piece
        ' drawn over the others it crosses.
        triangle30_3.BringToFront()
        ' Exact equality with 1 means the left button alone. If another button is held at the same
        ' time, the mask is larger (left plus right gives 3) and the piece does not move.
        If e.button = 1 Then
            ' _mouseDown is a form-level flag shared by every piece's handler. These handlers only
            ' read it, so a piece moves only while other code has set it to true.
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis

                If triangle30_3.Top <= 1 Then
                    ' This branch is taken when the piece's Top is at most one pixel below Panel1's top.
                    ' X still tracks the cursor while Y is pushed down.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' MouseNewPos holds the cursor converted from screen coordinates into Panel1's
                    ' client area. With Panel1's client origin at screen (200, 100) and the cursor
                    ' at screen (450, 130), X becomes 250.
                    formNewPos.X = MouseNewPos.X
                    ' The vertical position grows by one pixel per move event, counted from the
                    ' piece's own Top. For example, if the piece is at (120, 0) and the
                    ' cursor is at (130, 0), the piece goes to (130, 1). It keeps stepping down
                    ' one pixel per event until its Top is more than one pixel below Panel1's top.
                    formNewPos.Y = triangle30_3.Top + 1
                    ' Location is measured in the client coordinates of the piece's parent, while
                    ' formNewPos came from Panel1's, and the two agree when the piece sits
                    ' directly in Panel1. Because the Top test comes first, a piece in the corner
                    ' at (0, 0) takes this branch and goes to (cursor X, 1); it is not pushed
                    ' right.
                    triangle30_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are form fields that every handler overwrites on
                    ' each move, so after any move they hold the last applied location and cursor
                    ' point, whichever piece moved.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_3.Left <= 1 Then
                    ' Reached only when Top is at least 2, so a piece at (0, 40) comes here. A
                    ' negative Left also qualifies: -5 climbs to -4, then -3, one pixel per event.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The horizontal position grows by one pixel per move event, counted from the
                    ' piece's own Left, while Y follows the cursor. For example, if the piece
                    ' is at (1, 90) and the cursor is at (0, 150), the piece goes to (2, 150).
                    formNewPos.X = triangle30_3.Left + 1
                    ' Y comes from the cursor with no clamping. If the cursor is at or above
                    ' Panel1's top, the piece can be set back to a Top of 1 or less, and the next
                    ' event then takes the Top branch.
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Applies only when both Top and Left are at least 2. The cursor point is used
                    ' whole, so the grab offset inside the piece is lost and its corner snaps to
                    ' the pointer on the first move.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The piece's top-left corner is placed at the cursor's coordinates in Panel1,
                    ' converted from those Control.MousePosition reports. For example, a cursor at
                    ' (300, 200) in Panel1 gives a Location of (300, 200).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints. Refresh belongs to the form: it invalidates the
                    ' form and its child controls and redraws them at once, so each free move
                    ' costs a full redraw. The two edge branches only set Location.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle30_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_4.MouseMoveEvent
        ' Same sequence as every other piece handler in this class, written out separately for
        ' triangle30_4. Nothing shared chooses between them, so any change to the drag rules has
        ' to be repeated in each handler.
        triangle30_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle30_4.Top <= 1 Then
                    ' Top branch example: a piece at (80, 1) with the cursor at (95, 10) goes to
                    ' (95, 2). The next event sees Top 2 and switches to the free branch, where Y
                    ' jumps to the cursor's 10.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_4.Top + 1
                    triangle30_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_4.Left <= 1 Then
                    ' Left branch example: a piece at (0, 60) with the cursor at (-30, 70),
                    ' because the pointer has left Panel1 on the left, goes to (1, 70). The
                    ' negative cursor X is ignored here, since X comes from Left.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle30_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint comes after Location, formPos and MouseCurrentPos have all been
                    ' updated, so the redraw shows the new position.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle30_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_5.MouseMoveEvent
        triangle30_5.BringToFront()
        ' Both the button test and the _mouseDown test must pass. If either fails, nothing beyond
        ' BringToFront happens and no form field is written.
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle30_5.Top <= 1 Then
                    ' The position is read from Control.MousePosition at this moment rather than
                    ' from the event arguments, then converted from screen coordinates to Panel1
                    ' client coordinates.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A Top of -12 becomes -11. The step is one pixel whatever the depth, so a
                    ' piece far above the panel needs many move events to get back down to a Top
                    ' of 2.
                    formNewPos.Y = triangle30_5.Top + 1
                    triangle30_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle30_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' formNewPos is a form field, not a local. Both X and Y are assigned in every
                    ' branch before it is used, so no value left by another piece's handler
                    ' carries into this location.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle30_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_6.MouseMoveEvent
        ' Lifting this piece also pushes down any piece dragged earlier, so the one most recently
        ' moved over stays on top.
        triangle30_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle30_6.Top <= 1 Then
                    ' Corner trace with the cursor held at (0, 0), piece starting at (0, 0): first
                    ' event gives (0, 1); second, with Top 1, gives (0, 2); third, with Top 2 and
                    ' Left 0, gives (1, 0); fourth is back in this branch with Top 0.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_6.Top + 1
                    triangle30_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Only the top and left edges are tested. A cursor beyond Panel1's right or
                    ' bottom edge places the piece there unchanged in every branch.
                    formNewPos.X = triangle30_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' When a move event arrives with Top and Left both at least 2, this redraw
                    ' runs even if the piece does not actually change position.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle31_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_1.MouseMoveEvent
        ' Raised on each move, even when no drag follows, so the z-order among pieces tracks where
        ' the pointer last passed.
        triangle31_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle31_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A Top of exactly 1 still counts as at the edge and becomes 2. Only from 2
                    ' upward does the free branch take over on the next event.
                    formNewPos.Y = triangle31_1.Top + 1
                    triangle31_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Reached with Top at least 2 and Left at most 1. For a piece at (1, 300) with
                    ' the cursor at (40, 310), the result is (2, 310), not the cursor's 40.
                    formNewPos.X = triangle31_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The two edge branches end without this call, so only a free move forces the
                    ' immediate full-form redraw.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle31_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_2.MouseMoveEvent
        ' BringToFront runs on the move event, not the press, so a piece is raised only once the
        ' pointer moves over it.
        triangle31_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle31_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top is read from the control as it stands, not from formPos, so the step is
                    ' always relative to where this piece actually is.
                    formNewPos.Y = triangle31_2.Top + 1
                    triangle31_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left is likewise read from this control, so each edge step is relative to
                    ' this piece alone, whatever the shared fields hold from another piece.
                    formNewPos.X = triangle31_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Setting Location with the whole cursor point moves the piece's top-left
                    ' corner, so the pointer ends at the piece's corner, not at the spot where it
                    ' was grabbed.
                    triangle31_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle31_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_3.MouseMoveEvent
        ' Move events that arrive without the left button alone, or with _mouseDown false, end
        ' after this call.
        triangle31_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle31_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Worked case: a piece at (300, -3) with the cursor at (310, 5) goes to (310,
                    ' -2); four more events bring Top to 2.
                    formNewPos.Y = triangle31_3.Top + 1
                    triangle31_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X comes from Left, not the cursor, so it grows by exactly one per event
                    ' until Left reaches 2.
                    formNewPos.X = triangle31_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is the form's, so it redraws every piece and Panel1, not only this
                    ' one.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle31_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_4.MouseMoveEvent
        ' Same z-order step as the other pieces. The pieces share one parent order, so only the
        ' most recently hovered piece is frontmost.
        triangle31_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle31_4.Top <= 1 Then
                    ' MouseNewPos is overwritten here and is not compared with MouseCurrentPos, so
                    ' the move uses the cursor's absolute position and no difference from the
                    ' previous event.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_4.Top + 1
                    triangle31_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With Left at 0 and the cursor at (5, 80), the piece goes to (1, 80). On the
                    ' next event, with Left 1, it goes to (2, cursor Y).
                    formNewPos.X = triangle31_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Runs last in the free branch, after the shared fields are updated.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle31_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_5.MouseMoveEvent
        ' Same gatekeeping as the other handlers: z-order first, then a left-button-only test,
        ' then the shared _mouseDown flag.
        triangle31_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle31_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is the piece's Top plus one, not the cursor's Y. Dragging upward while the
                    ' piece sits at the top edge still moves it down by one pixel.
                    formNewPos.Y = triangle31_5.Top + 1
                    triangle31_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Reached only if the Top test failed, so the piece is known to have a Top of
                    ' at least 2 here.
                    formNewPos.X = triangle31_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint affects all controls on the form, including pieces that did not
                    ' move.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle31_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_6.MouseMoveEvent
        ' Raising happens before the drag checks, so a piece can be brought to the front without
        ' being moved.
        triangle31_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle31_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 0 becomes 1 and Top 1 becomes 2, so a piece pressed against the top edge
                    ' leaves this branch after at most two events if the cursor stays below
                    ' Panel1's top.
                    formNewPos.Y = triangle31_6.Top + 1
                    triangle31_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X comes from the control's Left, so pointer motion to the left cannot move
                    ' the piece further left while this branch applies.
                    formNewPos.X = triangle31_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' After this redraw, the next move event tests Top and Left again from the new
                    ' position, with no memory of which branch ran before.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle32_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_1.MouseMoveEvent
        ' Raising this piece changes the drawing order for every piece sharing its parent.
        triangle32_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle32_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (45, 0), cursor at (60, -8) gives (60, 1). The cursor's
                    ' negative Y does not matter here.
                    formNewPos.Y = triangle32_1.Top + 1
                    triangle32_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: piece at (-2, 70), cursor at (-15, 90) gives (-1, 90). Two more
                    ' events bring Left to 1 and then 2.
                    formNewPos.X = triangle32_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Paints the whole form once per free move event.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle32_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_2.MouseMoveEvent
        ' As in every handler here, nothing moves unless the button is 1 and _mouseDown is true;
        ' only the z-order changes.
        triangle32_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle32_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is added to the current Top, so after k events a piece starting at
                    ' Top t that stays in this branch sits at t + k.
                    formNewPos.Y = triangle32_2.Top + 1
                    triangle32_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: a piece at (1, 5) with the cursor at (20, 5) goes to (2, 5); the
                    ' next event, with Top 5 and Left 2, takes the free branch.
                    formNewPos.X = triangle32_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The immediate redraw happens only after a free move.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle32_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_3.MouseMoveEvent
        ' A purely visual step: raising the piece changes no position or shared field.
        triangle32_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle32_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For a piece at (0, 0), this branch wins over the Left branch; X jumps to the
                    ' cursor's X straight away.
                    formNewPos.Y = triangle32_3.Top + 1
                    triangle32_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A Left of exactly 1 is still treated as at the edge and becomes 2.
                    formNewPos.X = triangle32_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint includes Panel1 and every piece, not only this one.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle32_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_4.MouseMoveEvent
        ' This runs before the drag checks, so even a move event that does not drag raises the
        ' piece.
        triangle32_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle32_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The cursor's Y is ignored in this branch, so vertical pointer motion has no
                    ' effect until Top reaches 2.
                    formNewPos.Y = triangle32_4.Top + 1
                    triangle32_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The cursor's X is ignored in this branch, so horizontal pointer motion has
                    ' no effect until Left reaches 2.
                    formNewPos.X = triangle32_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The free branch ends with an immediate redraw; the edge branches do not.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle32_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_5.MouseMoveEvent
        ' Raises this piece in the shared z-order of its parent before the drag checks.
        triangle32_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle32_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A piece at (10, 1) with the cursor at (25, 30) goes to (25, 2). On the
                    ' following event it jumps to Y 30 via the free branch.
                    formNewPos.Y = triangle32_5.Top + 1
                    triangle32_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A piece at (1, 200) with the cursor at (30, 210) goes to (2, 210), and on
                    ' the next event to (30, cursor Y).
                    formNewPos.X = triangle32_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Redraws the form once the shared fields match the new location.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle32_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_6.MouseMoveEvent
        ' Raising on every move event, like the other pieces, makes the frontmost piece the one
        ' most recently moved over.
        triangle32_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle32_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Adding one to Top cannot skip past 2, so leaving this edge branch always
                    ' passes through the boundary value of 2.
                    formNewPos.Y = triangle32_6.Top + 1
                    triangle32_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With Left at -1 and the cursor at (3, 45), the piece goes to (0, 45), still
                    ' at the edge for the next event.
                    formNewPos.X = triangle32_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free branch triggers this form-wide redraw.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle33_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_1.MouseMoveEvent
        ' Z-order change first; the drag itself depends on both the left-button test and
        ' _mouseDown.
        triangle33_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle33_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The cursor read on the line above supplies only X here. Y steps from the
                    ' control's own Top, so a Top of 1 becomes 2.
                    formNewPos.Y = triangle33_1.Top + 1
                    triangle33_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Y follows the cursor in this branch, so vertical drags work while horizontal
                    ' ones wait for Left to reach 2.
                    formNewPos.X = triangle33_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' A full form redraw after the free move.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle33_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_2.MouseMoveEvent
        ' Raises this piece even when no drag follows.
        triangle33_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle33_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A piece at (70, -1) with the cursor at (75, 12) goes to (75, 0), then
                    ' (cursor X, 1), then (cursor X, 2).
                    formNewPos.Y = triangle33_2.Top + 1
                    triangle33_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A piece at (0, 20) with the cursor at (8, 25) goes to (1, 25). A Left of 0
                    ' needs two events to reach 2.
                    formNewPos.X = triangle33_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint covers the form and all its child controls.
                    Refresh()
                End If
            End If
        End If
    End Sub

    '------------------------------------------------
    Private Sub triangle33_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_3.MouseMoveEvent
        ' The last handler in this group follows the same sequence: raise, check the left button
        ' alone and _mouseDown, then place the piece.
        triangle33_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                'la petite manipulation de la fenetre est suffisante a mon avis
                If triangle33_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top branch for this piece: Top t at most 1 becomes t + 1, and X becomes the
                    ' cursor's X in Panel1.
                    formNewPos.Y = triangle33_3.Top + 1
                    triangle33_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left branch for this piece: Left l at most 1 becomes l + 1, and Y becomes
                    ' the cursor's Y in Panel1.
                    formNewPos.X = triangle33_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Like each free branch, this one ends with a form-wide redraw after the
                    ' shared fields are updated.
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
