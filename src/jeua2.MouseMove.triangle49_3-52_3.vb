' Drags a set of triangle pieces, each an AxTransPicture control, across Panel1 with the mouse.
' Each handler reacts only to its own piece's MouseMoveEvent: it raises the piece to the front
' and, while the reported button is exactly 1 and the form's _mouseDown flag is True, sets the
' piece's Location from the cursor position converted into Panel1 coordinates. A piece whose Top
' or Left is at most 1 is handled differently: on that axis it steps one pixel inward per event,
' and on the other axis it follows the cursor. Every handler writes the same form-level fields
' MouseNewPos, formNewPos, formPos and MouseCurrentPos, so their values always come from whichever
' handler ran last. Only the free-move branch of each handler calls Me.Refresh.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves triangle49_3 with the cursor while the left button is held. It pushes the piece back
    ''' one pixel when its top or left edge reaches the board's top or left plus one.
    ''' </summary>
    Private Sub triangle49_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_3.MouseMoveEvent

        ' BringToFront runs before the button and flag checks. Merely passing the cursor over a
        ' piece with no button held still raises it above its sibling controls.
        triangle49_3.BringToFront()
        ' The test is for a value of exactly 1. Any other button value, including one that
        ' combines buttons, skips the move entirely, although the piece has already been brought
        ' to the front.
        If (e.button = 1) Then
            ' The handler reads _mouseDown but never sets it, so the flag must already be True
            ' when the move event arrives. With the flag False, left-button movement over the
            ' piece only raises it.
            If _mouseDown Then
                ' The top check comes first. A piece at both the top and the left limit takes this
                ' branch, so only Y is nudged and X keeps following the cursor. The limit is
                ' Panel1's top edge, where the piece's Top, within its parent, is 0.
                If triangle49_3.Top <= 1 Then
                    ' Control.MousePosition is in screen coordinates. It is converted to Panel1's,
                    ' those of the piece's Location, which is measured from the parent's corner.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' The cursor point is used as the piece's new top-left corner. It is not
                    ' offset by the point where the piece was grabbed. For example, a cursor at
                    ' (120, -4) in Panel1 sets X to 120.
                    formNewPos.X = MouseNewPos.X
                    ' Y is the piece's own Top plus one, not the cursor's Y. The piece steps down
                    ' one pixel per move event while the condition holds. With a
                    ' Top of -1, successive events give 0, 1 and 2, and at 2 the free
                    ' branch takes over.
                    formNewPos.Y = triangle49_3.Top + 1
                    ' Assigning Location moves the control in a single step. Top and Left read on
                    ' the next event return these values.
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    ' The cursor position is stored here even though Y ignored it in this branch.
                    ' MouseCurrentPos therefore holds where the cursor was, not where the piece
                    ' went.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_3.Left <= 1 Then
                    ' The Top test failed on the way here, so this piece's Top is at least 2. This
                    ' branch handles only the left edge.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' The same stepping as for Y above. With a Left of 0,
                    ' events give 1, then 2, and the free branch takes over.
                    formNewPos.X = triangle49_3.Left + 1
                    ' Y follows the cursor while X steps. With Left 1 and the cursor at (-3, 85),
                    ' the piece moves to (2, 85).
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both Top and Left are at least 2 here. Trace: with the cursor at (150, 90),
                    ' the piece goes to (150, 90) and the next event stays in this branch. If the
                    ' cursor then reaches (150, -5), Top becomes -5. Later events take the top
                    ' branch and step Y through -4 up to 2. After that this branch sets Y back to
                    ' the cursor's -5, and the cycle repeats while the cursor stays above the
                    ' panel.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' No upper bound is checked. A cursor beyond Panel1's right or bottom edge
                    ' places the piece there unchanged.
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh redraws the whole form and its child controls at once, not just this
                    ' piece. It is called only in this branch, so the edge-stepping branches leave
                    ' repainting to the normal invalidation that follows a Location change.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles ties this copy to triangle49_4's MouseMoveEvent. The body repeats the triangle49_3
    ''' logic with every reference renamed to triangle49_4, so any change to the drag rules has to
    ''' be made in each handler separately.
    ''' </summary>
    Private Sub triangle49_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_4.MouseMoveEvent

        triangle49_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Top is read once, before the move. The new Top is not tested until the next
                ' event: from Top 1, Y becomes 2, and the following event sees 2 and takes the
                ' free branch.
                If triangle49_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_4.Top + 1
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: Left 1 and the cursor at (-3, 55) in Panel1 give Location (2, 55).
                    ' The cursor's X of -3 is discarded for this event.
                    formNewPos.X = triangle49_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The three branches differ only in which coordinates come from the cursor.
                    ' This repaint is the one call the edge branches lack.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle49_5 with the same rules. The note on the Y step below is its only
    ''' comment, and everything else matches the other pieces.
    ''' </summary>
    Private Sub triangle49_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_5.MouseMoveEvent

        triangle49_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Top <= 1 also covers negative values. A piece left at Top -10 takes this branch
                ' on twelve straight events, reaching -9, -8 and so on up to 2, before the free
                ' branch applies again.
                If triangle49_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Adds to this piece's own Top.
                    formNewPos.Y = triangle49_5.Top + 1
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' The step is taken from the piece's own Left, not from the cursor or Panel1's
                    ' size. It is one pixel however far outside the cursor is.
                    formNewPos.X = triangle49_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle49_6. Neither sender nor e's coordinates are used for positioning: the
    ''' position always comes from Control.MousePosition, read at the moment the handler runs.
    ''' </summary>
    Private Sub triangle49_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_6.MouseMoveEvent

        triangle49_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' A piece at Top 0 and Left 0 enters this branch. Only Y steps, to 1, and X jumps
                ' to the cursor, so a cursor at X 40 places the piece at (40, 1).
                If triangle49_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' formNewPos is a shared form field, not a local variable. Both of its
                    ' coordinates are assigned in every branch before the Location is set, so
                    ' values left by another piece's handler never carry into this move.
                    formNewPos.Y = triangle49_6.Top + 1
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle49_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle50_1. It starts the second group of names but has the same body as the
    ''' pieces above it.
    ''' </summary>
    Private Sub triangle50_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_1.MouseMoveEvent

        triangle50_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' The threshold is 1, not 0, so Top 1 still counts as at the edge. Only a Top of 2
                ' or more lets the cursor set Y.
                If triangle50_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_1.Top + 1
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle50_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: Left -6 and the cursor at (-6, 30) give Location (-5, 30). Seven
                    ' more events with the cursor held still bring Left to 2.
                    formNewPos.X = triangle50_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle50_2, bound only to that control's MouseMoveEvent.
    ''' </summary>
    Private Sub triangle50_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_2.MouseMoveEvent

        triangle50_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' The same handler runs on every move event the control raises while the button is
                ' held. The one-pixel steps therefore advance as fast as those events arrive, not
                ' on any timer.
                If triangle50_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_2.Top + 1
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle50_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle50_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repainting the whole form on every free move costs more as more pieces sit
                    ' on the form, since Refresh redraws every child as well.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle50_3, identical in structure to the others.
    ''' </summary>
    Private Sub triangle50_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_3.MouseMoveEvent

        triangle50_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' With Top 1 and Left 1, the Top test wins. The piece goes to (cursor X, 2), and
                ' on the next event the Left test decides, because Top is now 2.
                If triangle50_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_3.Top + 1
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle50_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Reached with Top of at least 2 and Left at most 1. Example: Top 20, Left 1
                    ' and the cursor at (8, 22) give Location (2, 22). The next event then follows
                    ' the cursor fully, moving to X 8.
                    formNewPos.X = triangle50_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle50_4. It keeps the same order: raise, test button, test flag, then
    ''' choose an edge or free branch.
    ''' </summary>
    Private Sub triangle50_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_4.MouseMoveEvent

        triangle50_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Panel1.PointToClient is called inside each branch, after the Top and Left tests.
                ' The tests depend only on the piece's current Location, not on the cursor.
                If triangle50_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_4.Top + 1
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle50_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle50_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    ' This branch updates MouseCurrentPos just as the free branch does, so the
                    ' field does not show whether the last move was stepped or free.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle50_5, identical in behavior to the other pieces.
    ''' </summary>
    Private Sub triangle50_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_5.MouseMoveEvent

        triangle50_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Example: Top -2 and the cursor at (75, -8) give Location (75, -1). The cursor's
                ' Y of -8 has no effect while this branch applies.
                If triangle50_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_5.Top + 1
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle50_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle50_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Reached when both Top and Left are at least 2. Here the cursor's point in
                    ' Panel1 becomes the Location directly.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle50_6. It ends the second group of names, with the same body as before.
    ''' </summary>
    Private Sub triangle50_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_6.MouseMoveEvent

        triangle50_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Only this piece's Top is tested. Other pieces at the edge do not affect this
                ' one, although all of them write the same shared position fields.
                If triangle50_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_6.Top + 1
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle50_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' With Left 1, X becomes 2 regardless of the cursor. A cursor at X 300 is
                    ' ignored for this one event, and the next event jumps the piece to X 300.
                    formNewPos.X = triangle50_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle51_1, with the same drag rules as the pieces above.
    ''' </summary>
    Private Sub triangle51_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_1.MouseMoveEvent

        triangle51_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' The test is inclusive at 1. A piece placed at Top 1 by a previous free move,
                ' with the cursor at Y 1, is stepped to 2 on the next event rather than following
                ' the cursor.
                If triangle51_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_1.Top + 1
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle51_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle51_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint happens after the shared fields are updated, so nothing inside
                    ' this handler observes them while the form is redrawing.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle51_2. Only the control name differs from the other handlers.
    ''' </summary>
    Private Sub triangle51_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_2.MouseMoveEvent

        triangle51_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Example: Top 0 and Left 50 with the cursor at (52, -1) give Location (52, 1).
                ' One more event brings Top to 2.
                If triangle51_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_2.Top + 1
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle51_2.Left <= 1 Then
                    ' The cursor point is converted here even though only its Y is used for the
                    ' new Location. Its X is kept in MouseNewPos and MouseCurrentPos.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle51_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle51_3, the same as its siblings.
    ''' </summary>
    Private Sub triangle51_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_3.MouseMoveEvent

        triangle51_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' While the cursor stays at or above Panel1's top, the piece steps down to 2 and
                ' then returns to the cursor's Y. These alternating moves repeat on every further
                ' event.
                If triangle51_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_3.Top + 1
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle51_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle51_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The whole-form repaint happens only on a free move, so a piece held against
                    ' an edge gets no forced redraw from this handler.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle51_4, bound to that control's MouseMoveEvent.
    ''' </summary>
    Private Sub triangle51_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_4.MouseMoveEvent

        triangle51_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If triangle51_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_4.Top + 1
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle51_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: Left 0 and the cursor at (-20, 64) give Location (1, 64). The next
                    ' event gives (2, y), and after that X follows the cursor again.
                    formNewPos.X = triangle51_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle51_5, identical to the other handlers.
    ''' </summary>
    Private Sub triangle51_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_5.MouseMoveEvent

        triangle51_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' The Left value is not consulted in this branch. A piece at Top -3 and Left -3
                ' first steps only Y, and its Left is stepped only after Top reaches 2.
                If triangle51_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_5.Top + 1
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle51_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle51_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Left-button movement with the flag True always ends in one of the three
                    ' branches. Every such event therefore changes Location, even with the cursor
                    ' unmoved.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle51_6. It ends the third group of names and keeps the same body.
    ''' </summary>
    Private Sub triangle51_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_6.MouseMoveEvent

        triangle51_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If triangle51_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_6.Top + 1
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle51_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left + 1 is computed from the value before this move. Two events in a row
                    ' from Left 0 give 1 and then 2.
                    formNewPos.X = triangle51_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle52_1, following the same rules as every piece above.
    ''' </summary>
    Private Sub triangle52_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_1.MouseMoveEvent

        triangle52_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Example: Top 1 with the cursor at (10, 200) gives Location (10, 2). The next
                ' event moves Y to 200 in the free branch.
                If triangle52_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_1.Top + 1
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle52_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is also the only call here that acts on the form itself. Every other
                    ' step touches this piece or the shared position fields.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle52_2, the same as its siblings.
    ''' </summary>
    Private Sub triangle52_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_2.MouseMoveEvent

        triangle52_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' A cursor outside Panel1 to the left or top gives negative client coordinates.
                ' The free branch can then place the piece at a negative Top or Left, which this
                ' test catches on the following event.
                If triangle52_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_2.Top + 1
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle52_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle52_3, the last piece in this group, with the same body as the rest.
    ''' </summary>
    Private Sub triangle52_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_3.MouseMoveEvent

        triangle52_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If triangle52_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_3.Top + 1
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: Top 30, Left -1 and the cursor at (-1, 33) give Location (0, 33).
                    ' Two more events bring Left to 2.
                    formNewPos.X = triangle52_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every handler, the move is complete and the shared fields are set
                    ' before the form is redrawn.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
