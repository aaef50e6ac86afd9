' Lets the user drag the triangle pieces triangle23_6 through triangle26_6 with the left mouse
' button, one MouseMoveEvent handler per piece, each with the same body. Every move event raises
' the piece in the z-order. While button 1 is reported and the shared _mouseDown flag is set, the
' pointer is read in Panel1's client coordinates and becomes the piece's new Location. On an axis
' where the piece's Top or Left is 1 or less, the piece is not placed at the pointer but stepped
' one pixel inward from its own position, so it creeps off that edge over successive events. All
' handlers write the same shared fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, and
' only the free-drag branch repaints the form.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every MouseMoveEvent of triangle23_6, and its body is the pattern the other handlers
    ''' here repeat for their own piece. It reads the shared _mouseDown flag and writes the shared
    ''' position fields, so after any drag those fields hold whatever the most recently moved piece
    ''' produced.
    ''' </summary>
    Private Sub triangle23_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_6.MouseMoveEvent
        ' This sits before the button and flag tests, so even hovering with no button held lifts
        ' this piece above the other controls in its parent.
        triangle23_6.BringToFront()

        ' A value of 1 means the left button alone. The test is an equality, so pressing another
        ' button at the same time, or no button, skips the whole drag.
        If e.button = 1 Then
            ' _mouseDown is not set in this handler. A move that reports button 1 while the flag
            ' is clear leaves the piece in place, apart from the z-order change.
            If _mouseDown Then
                ' There is a one-pixel tolerance: a piece Top of 1 or less
                ' takes this branch.
                If triangle23_6.Top <= 1 Then
                    ' MousePosition is in screen coordinates. PointToClient turns it into Panel1's
                    ' client coordinates, which is the frame the new Location is written in.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still follows the pointer in this branch; only Y is held to the one-pixel
                    ' step.
                    formNewPos.X = MouseNewPos.X
                    ' Y steps from the piece's own Top, not from the pointer. For example, if
                    ' its Top was 0, it becomes 1. Each further move event adds 1 until the
                    ' piece leaves this branch.
                    formNewPos.Y = triangle23_6.Top + 1
                    ' Location is the piece's top-left corner, so that corner lands under the
                    ' pointer instead of keeping the offset at which the piece was grabbed.
                    triangle23_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are only written in this handler, recording the
                    ' last placement and pointer point for any other code that reads them.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X steps by 1 from the piece's own Left, for example 1 becomes 2, while Y
                    ' follows the pointer. This branch is reached only when the top-edge test
                    ' failed.
                    formNewPos.X = triangle23_6.Left + 1
                    ' While X is held to the step, Y tracks the pointer freely, so the piece can
                    ' still slide along the left edge.
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both axes come from the pointer here. For example, with the pointer at (120,
                    ' 80) the piece goes to (120, 80). If the pointer then moves to (0, 80), this
                    ' branch runs again because Left was 120, and it sets Left to 0. The next
                    ' event then takes the left-edge branch and gives X = 1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Of the three branches, only this one repaints the form. The two edge
                    ' branches leave redrawing to the Location change.
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle24_1 with the same steps as triangle23_6 and writes the same shared fields, so
    ''' whichever piece moves last decides what they hold.
    ''' </summary>
    Private Sub triangle24_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_1.MouseMoveEvent
        ' Raises the piece on every move event, whether or not a button is held.
        triangle24_1.BringToFront()

        ' Only the left button alone, reported as 1, starts the drag steps below.
        If e.button = 1 Then
            If _mouseDown Then
                ' The top-edge test wins at a corner. This keeps X following the pointer while Y
                ' steps by 1 from its own Top.
                If triangle24_1.Top <= 1 Then
                    ' The pointer is read fresh on every event instead of being derived from
                    ' MouseCurrentPos. The placement therefore depends on earlier events only
                    ' through the piece's own Top and Left in the edge branches.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_1.Top + 1
                    triangle24_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle24_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With Top and Left both 2 or more, both axes come from the pointer, so a
                    ' single event can carry the piece onto or past either edge.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The whole form is repainted only after a free move.
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag steps as triangle23_6, applied to triangle24_2. The nudge starts from the piece's
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle24_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_2.MouseMoveEvent
        triangle24_2.BringToFront()

        ' The drag needs both the left button alone (value 1) and the shared _mouseDown flag; the
        ' flag is tested second.
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top within one pixel of Panel1's top, or above it, takes the nudge branch instead of
                ' following the pointer.
                If triangle24_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, Top -4 gives Y = -3 on this event. It then takes five more
                    ' events to reach 2, after which the pointer controls Y again.
                    formNewPos.Y = triangle24_2.Top + 1
                    triangle24_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle24_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free drag: the new point comes straight from the pointer in Panel1
                    ' coordinates, with no grab offset applied.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle24_3 with the same three-way choice as triangle23_6: top edge first, then left
    ''' edge, then free movement. It writes the same shared fields.
    ''' </summary>
    Private Sub triangle24_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_3.MouseMoveEvent
        ' Raising the piece first means it is drawn above its neighbours while it moves.
        triangle24_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The edge is judged from where the previous event left the piece, not from the
                ' pointer. A pointer far above Panel1 still gives a free move if Top is currently
                ' 2 or more.
                If triangle24_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is relative to the piece's current Top. For example, Top 1 becomes
                    ' 2, and the next event no longer takes this branch.
                    formNewPos.Y = triangle24_3.Top + 1
                    triangle24_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, Left 0 gives X = 1 and Left 1 gives X = 2, so a piece sitting
                    ' at 0 leaves this branch after two events.
                    formNewPos.X = triangle24_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MouseNewPos is reassigned in every branch, so the shared field always holds
                    ' the point from this event when the handler finishes.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle24_4 with the same steps as triangle23_6. The only per-piece difference is
    ''' which control is raised, tested and moved.
    ''' </summary>
    Private Sub triangle24_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_4.MouseMoveEvent
        ' Runs on every move event, before any button test.
        triangle24_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The tolerance of 1 means Top values of 1, 0 and anything negative all count as
                ' being at the top edge.
                If triangle24_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' formNewPos is shared, but both of its coordinates are assigned before
                    ' Location is set, so no value from another piece carries over.
                    formNewPos.Y = triangle24_4.Top + 1
                    triangle24_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, with Left at -2 this gives X = -1, while Y takes the pointer's
                    ' Y in Panel1 coordinates.
                    formNewPos.X = triangle24_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Neither coordinate is clamped here, so a pointer outside Panel1 gives a
                    ' Location outside its client area.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form only after a free move.
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag steps as triangle23_6, applied to triangle24_5. The edge branches step 1 pixel per
    ''' move event from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle24_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_5.MouseMoveEvent
        ' Moves this piece to the front of the z-order on each move event, even when no drag
        ' follows.
        triangle24_5.BringToFront()

        ' Any value other than 1, including a combined press, skips the drag.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle24_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event moves the piece down by exactly one pixel, however far the
                    ' pointer moved vertically.
                    formNewPos.Y = triangle24_5.Top + 1
                    triangle24_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The top test already failed here, so Top is at least 2, and Y is given to
                    ' the pointer.
                    formNewPos.X = triangle24_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free branch: with Top and Left both 2 or more, the piece follows the pointer
                    ' on both axes.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle24_6 with the same steps as triangle23_6, reading _mouseDown and writing the
    ''' shared position fields.
    ''' </summary>
    Private Sub triangle24_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_6.MouseMoveEvent
        ' Raises the piece before the button test, so a hover also reorders it.
        triangle24_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' At a corner where Top and Left are both 1 or less, this branch wins and Left is
                ' not stepped.
                If triangle24_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, Top 0 gives Y = 1 here, while X jumps to the pointer's X.
                    formNewPos.Y = triangle24_6.Top + 1
                    triangle24_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left is stepped from the piece's own value, not from the pointer, so pointer
                    ' movement along X is ignored while the piece stays at the left edge.
                    formNewPos.X = triangle24_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer point becomes Location as it is, so the piece's top-left corner
                    ' sits under the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints.
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag steps as triangle23_6, applied to triangle25_1. All three branches write the
    ''' shared fields.
    ''' </summary>
    Private Sub triangle25_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_1.MouseMoveEvent
        triangle25_1.BringToFront()

        ' Only the left button alone (value 1) leads into the drag.
        If e.button = 1 Then
            If _mouseDown Then
                ' The first branch handles pieces at or above Panel1's top edge.
                If triangle25_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y moves down by one from Top, while X comes from the pointer.
                    formNewPos.Y = triangle25_1.Top + 1
                    triangle25_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, Left 1 becomes 2, which leaves this branch on the next event
                    ' unless the pointer drags Left back to 1 or less.
                    formNewPos.X = triangle25_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With both coordinates 2 or more, the pointer alone decides the new Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle25_2 with the same steps as triangle23_6. Like the other handlers, it
    ''' overwrites the shared position fields on every drag event.
    ''' </summary>
    Private Sub triangle25_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_2.MouseMoveEvent
        ' Raises the piece on any move event, with or without a button held.
        triangle25_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The branch is chosen from the piece's Location before this event, not from the
                ' pointer.
                If triangle25_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, Top -1 gives Y = 0, and the next event still takes this branch.
                    formNewPos.Y = triangle25_2.Top + 1
                    triangle25_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This step only runs when Top is 2 or more.
                    formNewPos.X = triangle25_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come from the pointer in Panel1's client coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Edge steps skip this repaint; only free moves repaint the form.
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle25_3 with the same steps as triangle23_6. It reads _mouseDown and writes
    ''' MouseNewPos, formNewPos, formPos and MouseCurrentPos.
    ''' </summary>
    Private Sub triangle25_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_3.MouseMoveEvent
        triangle25_3.BringToFront()

        ' The left button alone is reported as 1. Other values, including combinations with
        ' another button, leave the piece undragged.
        If e.button = 1 Then
            If _mouseDown Then
                ' The tolerance means a Top of 1 counts as at the edge, so the piece ends at Top 2
                ' before it can follow the pointer vertically.
                If triangle25_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is one pixel per event, independent of how far the pointer moved.
                    formNewPos.Y = triangle25_3.Top + 1
                    triangle25_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, Left -5 becomes -4. Six further events reach 2, after which X
                    ' follows the pointer again.
                    formNewPos.X = triangle25_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' For example, with the pointer at (30, 50), Location becomes (30, 50), since
                    ' no grab offset is subtracted.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle25_4 with the same steps as triangle23_6.
    ''' </summary>
    Private Sub triangle25_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_4.MouseMoveEvent
        ' The raise comes first, so the piece is on top even on events that move nothing.
        triangle25_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Top is tested before Left, so a piece at the top-left corner has only its Y
                ' stepped.
                If triangle25_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, Top 1 gives Y = 2, which ends the top-edge stepping on the next
                    ' event.
                    formNewPos.Y = triangle25_4.Top + 1
                    triangle25_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left is stepped by one pixel, while Y follows the pointer.
                    formNewPos.X = triangle25_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free branch: Location is taken straight from the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle25_5 with the same steps as triangle23_6, sharing the position fields with
    ''' every other piece's handler.
    ''' </summary>
    Private Sub triangle25_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_5.MouseMoveEvent
        triangle25_5.BringToFront()

        ' The drag needs the left button alone, then the shared flag.
        If e.button = 1 Then
            If _mouseDown Then
                ' Pieces at or above Panel1's top edge step down one pixel per event instead of
                ' jumping to the pointer's Y.
                If triangle25_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_5.Top + 1
                    triangle25_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, Left 0 gives X = 1 on this event, with Y taken from the
                    ' pointer.
                    formNewPos.X = triangle25_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer point is used as it is, with no limit to Panel1's size.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle25_6 with the same steps as triangle23_6.
    ''' </summary>
    Private Sub triangle25_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_6.MouseMoveEvent
        ' Runs before the button check, so it reorders the piece even on plain hover.
        triangle25_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The edge state comes from the piece's current Top, set by the previous event or
                ' by other code.
                If triangle25_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_6.Top + 1
                    triangle25_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Reached only when Top is at least 2. For example, Left -1 gives X = 0.
                    formNewPos.X = triangle25_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both axes follow the pointer, and the edge branches apply again only once
                    ' the piece's Top or Left is 1 or less.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle26_1 with the same steps as triangle23_6. The values it leaves in the shared
    ''' fields replace those from any earlier piece.
    ''' </summary>
    Private Sub triangle26_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_1.MouseMoveEvent
        triangle26_1.BringToFront()

        ' A value of 1 alone starts the drag; no other button value does.
        If e.button = 1 Then
            If _mouseDown Then
                ' This tests the piece's current Top. A piece already at 1 or less is stepped
                ' rather than placed at the pointer's Y.
                If triangle26_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_1.Top + 1
                    triangle26_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Stepping one pixel from Left lets the piece leave the left edge gradually
                    ' while Y stays under pointer control.
                    formNewPos.X = triangle26_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free drag: the top-left corner goes to the pointer position in Panel1
                    ' coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag steps as triangle23_6, applied to triangle26_2. Y steps by 1 from its own
    ''' Top while the piece stays at the top edge.
    ''' </summary>
    Private Sub triangle26_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_2.MouseMoveEvent
        triangle26_2.BringToFront()

        ' Only the left button alone, reported as 1, leads to a move.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle26_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, Top -2 gives Y = -1. Three more events then reach 2, and Y
                    ' follows the pointer again after that.
                    formNewPos.Y = triangle26_2.Top + 1
                    triangle26_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This runs when Top is 2 or more and Left is 1 or less.
                    formNewPos.X = triangle26_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come from the pointer, so the piece can jump anywhere,
                    ' including back to an edge.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag steps as triangle23_6, applied to triangle26_3. X steps by 1 from its own
    ''' Left while the piece stays at the left edge.
    ''' </summary>
    Private Sub triangle26_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_3.MouseMoveEvent
        triangle26_3.BringToFront()

        ' The drag requires button value 1 and the shared _mouseDown flag together.
        If e.button = 1 Then
            If _mouseDown Then
                ' At a corner, this top test runs first, so X is not stepped even if Left is 1 or
                ' less.
                If triangle26_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_3.Top + 1
                    triangle26_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, Left 1 gives X = 2, which leaves this branch on the next event.
                    formNewPos.X = triangle26_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The free branch is the only one that repaints the form afterwards.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle26_4 with the same steps as triangle23_6.
    ''' </summary>
    Private Sub triangle26_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_4.MouseMoveEvent
        ' Raises the piece on every move event.
        triangle26_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The tolerance of 1 puts Top values of 1, 0 and negatives in this branch.
                If triangle26_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, Top 0 gives Y = 1, and Y = 2 on the following event.
                    formNewPos.Y = triangle26_4.Top + 1
                    triangle26_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Reached only after the top test fails, so Top is at least 2 here.
                    formNewPos.X = triangle26_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With neither edge reached, the pointer sets both coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle26_5 with the same steps as triangle23_6, writing the shared fields each time
    ''' it moves the piece.
    ''' </summary>
    Private Sub triangle26_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_5.MouseMoveEvent
        triangle26_5.BringToFront()

        ' Other button values, or a combined press, skip the drag but not the raise above.
        If e.button = 1 Then
            If _mouseDown Then
                ' Tests the piece's current Top, not the pointer's Y.
                If triangle26_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step is taken from Top, so the pointer's vertical motion has
                    ' no effect until the piece leaves this branch.
                    formNewPos.Y = triangle26_5.Top + 1
                    triangle26_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, Left -3 gives X = -2, while Y comes from the pointer.
                    formNewPos.X = triangle26_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates follow the pointer, with no grab offset and no clamping.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle26_6, the last piece in this group, with the same steps as triangle23_6 and
    ''' the same shared fields.
    ''' </summary>
    Private Sub triangle26_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_6.MouseMoveEvent
        ' The raise happens on every move event, before any test.
        triangle26_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' A piece at or above Panel1's top edge has its Y stepped down one pixel instead
                ' of following the pointer.
                If triangle26_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, Top 1 gives Y = 2, which sends the next event to the left-edge
                    ' test or the free branch.
                    formNewPos.Y = triangle26_6.Top + 1
                    triangle26_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, Left 0 gives X = 1, with Y taken from the pointer.
                    formNewPos.X = triangle26_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free drag from the pointer position in Panel1 client coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form only after a free move, as in the other handlers.
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

End Class
