' Lets the user drag each triangle piece around Panel1 with the mouse. There is one move handler
' per piece, and every handler has the same body. Each handler first raises its piece in the
' z-order. Then, only while e.button is 1 and the form's _mouseDown flag is set, it converts the
' screen pointer to Panel1 client coordinates and writes that point as the piece's new Location,
' except that a piece within one pixel of the top or left edge is stepped one pixel inward on that
' axis per event. All handlers write the same shared fields MouseNewPos, formNewPos, formPos and
' MouseCurrentPos, so after any move those fields describe whichever piece moved last, and
' _mouseDown is only read here.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drags triangle1_5. The new Location is the pointer position itself in Panel1 coordinates,
    ''' with no grab offset subtracted, so on the first move of a drag the piece's top-left corner
    ''' jumps to the cursor.
    ''' </summary>
    Private Sub triangle1_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_5.MouseMoveEvent

        ' This runs on every move event, before any button test, so passing the pointer over the
        ' piece with no button held still raises it above its sibling controls.
        triangle1_5.BringToFront()

        ' Both e.button equal to 1 and the shared _mouseDown flag must hold. If either fails, the
        ' handler ends with the piece raised but not moved, and none of the shared fields change.
        If e.button = 1 Then
            If _mouseDown Then
                ' There is a one-pixel margin: a piece whose Top is 1 or
                ' less takes this branch.
                If triangle1_5.Top <= 1 Then
                    ' MousePosition is in screen coordinates. PointToClient makes it relative to
                    ' Panel1's top-left corner, so a pointer 200 pixels right of Panel1's left
                    ' edge gives an X of 200.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the pointer here. It is stepped from the piece's
                    ' own Top, so each move event at the edge pushes the piece down by one.
                    ' Example: a Top of 0 becomes 1, then 2 on the next event, while X
                    ' tracks the pointer.
                    formNewPos.Y = (triangle1_5.Top + 1)

                    ' Setting Location moves the control at once. This branch does not call
                    ' Refresh, unlike the free-drag branch.
                    triangle1_5.Location = formNewPos
                    ' formPos and MouseCurrentPos are written in every moving branch but never
                    ' read in these handlers, so they only keep the last drag position for the
                    ' rest of the form.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle1_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top case. X steps right by one per event from the piece's
                    ' own Left, while Y follows the pointer. Example: a Left of 1 becomes 2.
                    formNewPos.X = (triangle1_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle1_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free drag, where both coordinates come straight from the pointer. If the
                    ' pointer itself is at Y 0 or 1, the piece lands inside the margin and the
                    ' next event takes the top branch instead. Example: pointer at (40, 0) gives
                    ' Location (40, 0), then (40, 1) on the next event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle1_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Refresh invalidates the form and its child controls and redraws them at
                    ' once. Only the free-drag branch repaints this way.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same drag rules to triangle1_6. It writes the same shared fields; an edge
    ''' nudge here starts from its own Top or Left.
    ''' </summary>
    Private Sub triangle1_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_6.MouseMoveEvent

        triangle1_6.BringToFront()

        ' e.button is tested before _mouseDown. Moving with the button up, or with it down while
        ' _mouseDown is False, leaves the piece where it is.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle1_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top is read again on each event, so the nudges add up. A piece resting at
                    ' Top 1 is at 2 after one event and is then out of the margin, so the free
                    ' branch takes over.
                    formNewPos.Y = (triangle1_6.Top + 1)

                    triangle1_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle1_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only a piece with Top above 1 gets here. Example: Left 0 with the pointer at
                    ' Y 120 gives Location (1, 120), and Left 1 would give (2, 120).
                    formNewPos.X = (triangle1_6.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle1_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle1_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' After the repaint, the shared fields and the piece's Location all hold the
                    ' same point.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle2_1 with the same three-way test: the top margin first, then the left margin,
    ''' then free movement. Each branch sets the piece's Location before copying formNewPos into
    ''' formPos, so in these handlers formPos always equals the Location just set.
    ''' </summary>
    Private Sub triangle2_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_1.MouseMoveEvent

        triangle2_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' A Top below zero also takes this branch and climbs by one per event. From -5 it
                ' takes seven events (-4, -3, -2, -1, 0, 1, 2) before the free branch resumes.
                If triangle2_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle2_1.Top + 1)

                    triangle2_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The X written here depends only on the piece, never on the pointer, so
                    ' horizontal pointer motion is ignored until Left passes 1.
                    formNewPos.X = (triangle2_1.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Only this branch repaints. An edge nudge moves the piece without the
                    ' explicit repaint.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle2_2 by the same rules. The pointer is read from the form's MousePosition when
    ''' the handler runs, not from coordinates in e, so it reflects where the cursor is at that
    ''' moment.
    ''' </summary>
    Private Sub triangle2_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_2.MouseMoveEvent

        triangle2_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The margin test uses the piece's current Top, not the pointer. A pointer far
                ' below the edge does not free the piece until its Top has stepped past 1.
                If triangle2_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle2_2.Top + 1)

                    triangle2_2.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos receives the converted pointer, while formPos receives the
                    ' nudged point. In this branch the two differ in Y. Example: pointer (70, 300)
                    ' with Top 0 gives formPos (70, 1) and MouseCurrentPos (70, 300).
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle2_2.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same drag rules to triangle2_3. At an edge, one coordinate steps by one from the
    ''' piece's own Top or Left instead of following the pointer.
    ''' </summary>
    Private Sub triangle2_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_3.MouseMoveEvent

        triangle2_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' For triangle2_3, a corner piece is also taken here. Its Left stays unchecked
                ' until Top passes 1, and X follows the pointer meanwhile.
                If triangle2_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle2_3.Top + 1)

                    triangle2_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left -2 steps to -1, then 0, 1 and 2 over four events, while Y
                    ' follows the pointer on each.
                    formNewPos.X = (triangle2_3.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same drag rules to triangle2_4, with the same one-pixel margin against Panel1's
    ''' top and left edges.
    ''' </summary>
    Private Sub triangle2_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_4.MouseMoveEvent

        triangle2_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The margin is on the top and left edges only. No test here limits how far right
                ' or down triangle2_4 can be dragged.
                If triangle2_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle2_4.Top + 1)

                    triangle2_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is shared, but both of its coordinates are rewritten before use
                    ' in every branch, so a value left by another piece never leaks into this one.
                    formNewPos.X = (triangle2_4.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle2_5 by the same rules. A drag only continues while this piece keeps receiving
    ''' move events from its own control; this handler reads no other piece's position.
    ''' </summary>
    Private Sub triangle2_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_5.MouseMoveEvent

        triangle2_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The edge test comes before any reading of the pointer, so the branch is chosen
                ' from where the piece is, not from where the cursor is.
                If triangle2_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle2_5.Top + 1)

                    triangle2_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle2_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Repaints only after a free move. Moves inside the margin rely on the
                    ' Location change to redraw the piece.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle2_6. It reads the same _mouseDown flag as every other piece, so one flag gates
    ''' dragging for the whole set.
    ''' </summary>
    Private Sub triangle2_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_6.MouseMoveEvent

        triangle2_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' With Top at 1 or less, each event moves the piece down exactly one pixel,
                ' whatever the vertical pointer distance.
                If triangle2_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle2_6.Top + 1)

                    triangle2_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only Left steps here. Y takes the pointer's client Y, which can be negative
                    ' if the cursor is above Panel1.
                    formNewPos.X = (triangle2_6.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle2_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle3_1 with the same body. BringToFront runs first, so the piece being dragged is
    ''' drawn above any piece it passes over.
    ''' </summary>
    Private Sub triangle3_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_1.MouseMoveEvent

        triangle3_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 1, Left 0 and pointer (5, 60). The top branch gives (5, 2), and the
                ' next event, with Top 2 and Left 5, takes the free branch.
                If triangle3_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle3_1.Top + 1)

                    triangle3_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left 1 with the pointer at (90, 45) gives (2, 45). The pointer's X
                    ' of 90 is ignored for this event.
                    formNewPos.X = (triangle3_1.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle3_2 by the same rules. Each branch writes MouseNewPos first and
    ''' MouseCurrentPos last, so within one event the two always match.
    ''' </summary>
    Private Sub triangle3_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_2.MouseMoveEvent

        triangle3_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' A piece dropped into the margin stays there after the drag ends. It is only
                ' stepped out on later move events while dragging.
                If triangle3_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle3_2.Top + 1)

                    triangle3_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle3_2.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Refresh covers the whole form and its children, not just this piece.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle3_3 under the same rules. After the first free move, the piece's Location
    ''' equals the pointer's Panel1 point until the pointer enters the one-pixel margin.
    ''' </summary>
    Private Sub triangle3_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_3.MouseMoveEvent

        triangle3_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The test is less than or equal, so a Top of exactly 1 still counts as on the
                ' edge and steps to 2.
                If triangle3_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle3_3.Top + 1)

                    triangle3_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step is always one pixel, so the number of events needed grows with how
                    ' far past the edge the piece sits.
                    formNewPos.X = (triangle3_3.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle3_4. Every field it changes is shared with the other handlers. Only the
    ''' control's own Location is specific to this piece.
    ''' </summary>
    Private Sub triangle3_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_4.MouseMoveEvent

        triangle3_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' With Top 0 the piece needs two events to leave the margin: 0 to 1, then 1 to 2.
                If triangle3_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle3_4.Top + 1)

                    triangle3_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle3_4.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' No repaint occurs in the margin branches. An explicit redraw of the form
                    ' happens only on a free move.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle3_5 with the same body. The pointer is converted to Panel1 coordinates on
    ''' every event, so the result follows Panel1's current position on screen.
    ''' </summary>
    Private Sub triangle3_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_5.MouseMoveEvent

        triangle3_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Top is checked before Left, and free movement happens only when both are above
                ' 1.
                If triangle3_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle3_5.Top + 1)

                    triangle3_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left 0 and pointer Y 10 give Location (1, 10). A further event with
                    ' Left 1 gives (2, 10), assuming the pointer has not moved.
                    formNewPos.X = (triangle3_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle3_6 by the same rules, raising the piece on every move event before the drag
    ''' checks.
    ''' </summary>
    Private Sub triangle3_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_6.MouseMoveEvent

        triangle3_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The one-pixel margin also catches a piece whose Top is 0 because the pointer
                ' touched Panel1's top edge during a free move.
                If triangle3_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle3_6.Top + 1)

                    triangle3_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle3_6.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle3_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Repaints after the free move only.
                    Refresh()
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Drags triangle4_1. Its body follows the same drag rules as the other pieces.
    ''' </summary>
    Private Sub triangle4_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_1.MouseMoveEvent

        ' Every branch converts the pointer before choosing coordinates, even in the margin
        ' branches, so MouseCurrentPos is kept current whichever branch runs.
        triangle4_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                If triangle4_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Only Y is stepped here. A pointer moving sideways still drags the piece
                    ' horizontally along the edge.
                    formNewPos.Y = (triangle4_1.Top + 1)

                    triangle4_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This runs only when Top is above 1, so a piece leaves the left margin while
                    ' still following the pointer vertically.
                    formNewPos.X = (triangle4_1.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same drag rules to triangle4_2, starting any edge nudge from its own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle4_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_2.MouseMoveEvent

        triangle4_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top -1 steps to 0, then 1, then 2, taking three events before the
                ' pointer controls Y again.
                If triangle4_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle4_2.Top + 1)

                    triangle4_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle4_2.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' After this repaint, the shared fields all describe triangle4_2 until another
                    ' piece moves.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle4_3 with the same three-way branch. Only one branch runs per event, and
    ''' exactly one Location change is made.
    ''' </summary>
    Private Sub triangle4_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_3.MouseMoveEvent

        triangle4_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Top and Left are compared against 1, not 0, so positions 0 and 1 on either axis
                ' both count as at the edge.
                If triangle4_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle4_3.Top + 1)

                    triangle4_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle4_3.Left + 1)
                    ' The step is based on Left, not on formPos. formPos may hold the position of
                    ' a different piece from an earlier drag.
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle4_4 under the same rules. Nothing here checks which piece _mouseDown was set
    ''' for, so moves over this piece act on it alone.
    ''' </summary>
    Private Sub triangle4_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_4.MouseMoveEvent

        triangle4_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 0, pointer (25, 80). The piece goes to (25, 1), then to (25, 2),
                ' then follows the pointer to (25, 80).
                If triangle4_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle4_4.Top + 1)

                    triangle4_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle4_4.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Only a free move reaches this repaint.
                    Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Drags triangle4_5 by the same rules: raise the piece, check the button and _mouseDown, then
    ''' nudge it off the top or left margin or place it at the pointer.
    ''' </summary>
    Private Sub triangle4_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_5.MouseMoveEvent

        triangle4_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The top test wins over the left test, so a corner piece leaves the top margin
                ' first.
                If triangle4_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle4_5.Top + 1)

                    triangle4_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left 1 and pointer (3, 200) give (2, 200). The next event, with
                    ' Left 2, lets X follow the pointer again.
                    formNewPos.X = (triangle4_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle4_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Repaints after a free move, leaving the piece's Location, formPos and
                    ' formNewPos equal to the pointer's Panel1 point.
                    Refresh()
                End If

            End If
        End If

    End Sub
End Class
