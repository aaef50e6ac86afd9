' Lets the user drag a set of picture controls across the form with the left button, one handler
' per control, each bound through its Handles clause to that control's MouseMoveEvent. Every
' handler follows the same path: raise the control in the z-order, require an e.button of 1 and a
' True _mouseDown, read the pointer in Panel1's client coordinates, pick a new Location and record
' it. The handlers share the class fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so
' after any move these hold the values of the control moved last. A control whose Top or Left is 1
' or less is stepped one pixel off that edge on that axis instead of following the pointer.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Computes the new location one axis at a time, and the edge tests below decide the source for
    ''' each. A coordinate is either the pointer's panel coordinate or the piece's own coordinate
    ''' plus one. Each branch writes in the same order: MouseNewPos, then formNewPos, then Location,
    ''' then formPos and MouseCurrentPos. Each branch also sets both X and Y of the shared
    ''' formNewPos, so nothing left there by another piece's handler reaches this piece.
    ''' </summary>
    Private Sub triangle46_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_2.MouseMoveEvent
        ' Runs before the button test, so simply passing the pointer over the piece with no button
        ' held already raises it above its siblings. During a drag the piece is raised again on
        ' every move event.
        triangle46_2.BringToFront()
        ' Only an e.button of exactly 1 moves the piece. With any other value the body is skipped,
        ' and only the z-order change above has happened.
        If (e.button = 1) Then
            ' The button value alone is not enough: with _mouseDown False, a move event reporting
            ' button 1 still leaves the piece in place.
            If _mouseDown Then
                ' The top edge is tested before the left edge, so a piece that meets both
                ' conditions gets only the vertical nudge on this event. The test allows one pixel
                ' of slack: a piece Top of 1 or less takes this branch.
                If (triangle46_2.Top <= 1) Then
                    ' Control.MousePosition is in screen coordinates, and PointToClient converts
                    ' it to Panel1's client area. With the pointer at screen (500, 300) and
                    ' Panel1's client origin at screen (200, 100), MouseNewPos becomes (300, 200).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not come from the pointer here. It grows by one from the piece's
                    ' own Top, so while the piece stays in this branch it creeps down
                    ' one pixel per move event. With a Top of 0, two move events place it
                    ' at 1 and 2, and the pointer's Y is ignored.
                    formNewPos.Y = triangle46_2.Top + 1
                    triangle46_2.Location = formNewPos
                    ' From here on, formPos holds the location just given to this piece and
                    ' MouseCurrentPos holds the pointer's panel position. Every handler in the
                    ' class writes these same two fields.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle46_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X grows by one from the piece's own Left instead of following the pointer, so
                    ' the piece moves one pixel to the right per move event while Y tracks the
                    ' pointer. With a Left of 0, two events give X 1 and then 2.
                    formNewPos.X = triangle46_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Both coordinates follow the pointer here.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' No grab offset is subtracted: Location is set to the pointer point itself. A
                    ' piece grabbed 20 pixels in from its left edge, with the pointer at panel X
                    ' 300, gets a Left of 300 rather than 280.
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this free-follow branch calls Me.Refresh, which repaints the form and
                    ' its child controls. The two edge branches move the piece without it.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies the triangle46_2 rules to triangle46_3. Which branch runs depends on this piece's
    ''' current Top and Left, read afresh on each event, not on where the pointer is.
    ''' </summary>
    Private Sub triangle46_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_3.MouseMoveEvent
        triangle46_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' The comparison has no lower bound, so negative values pass as well. A piece at
                ' Top -40 takes this branch and moves down one pixel per event, to -39 and then
                ' -38, while its X keeps following the pointer.
                If (triangle46_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_3.Top + 1
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle46_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle46_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' This repeats the drag rules of triangle46_2_MouseMoveEvent for triangle46_4. A nudge here
    ''' continues from this piece's own Top or Left.
    ''' </summary>
    Private Sub triangle46_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_4.MouseMoveEvent
        triangle46_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' With Top at 2 and Left at 0, this test fails and the ElseIf below runs. There
                ' Left becomes 1 and Y takes the pointer's panel Y.
                If (triangle46_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_4.Top + 1
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle46_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' MouseNewPos.X is read but not used for the location in this branch. With
                    ' Left at -5 and the pointer at panel X 250, the new X is -4, not 250.
                    formNewPos.X = triangle46_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' triangle46_5 handler with the same rules as triangle46_2. No shared routine is called, so
    ''' each handler carries its own copy of the branches, and a change to the rules has to be made
    ''' in each one.
    ''' </summary>
    Private Sub triangle46_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_5.MouseMoveEvent
        triangle46_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle46_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Once Top passes 1 the pointer decides Y again. So with Left above 1 and the
                    ' pointer held at panel Y 0, the piece cycles: Top 0 becomes 1, then 2, then
                    ' the free-follow branch sets it back to 0. The steps then repeat on the
                    ' following events.
                    formNewPos.Y = triangle46_5.Top + 1
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle46_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle46_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint runs on every move event that reaches the free-follow branch,
                    ' so a drag repaints the form once per movement the control reports.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' triangle46_6 handler. The sender argument is not read; the piece is named directly in the
    ''' body, so this code moves only triangle46_6, whatever raised the event.
    ''' </summary>
    Private Sub triangle46_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_6.MouseMoveEvent
        triangle46_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle46_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y is taken from Top before the move, so a piece at Top 1 goes to 2,
                    ' and the next event no longer takes this branch.
                    formNewPos.Y = triangle46_6.Top + 1
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle46_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left 1 counts as the edge and Left 2 does not. A piece at Left 1 is moved to
                    ' 2, and on the next event its X follows the pointer again unless Top sends it
                    ' to the first branch.
                    formNewPos.X = triangle46_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' triangle47_1 handler with the triangle46_2 rules. Nothing but e.button is read from the
    ''' event argument; the position always comes from Control.MousePosition at the moment the
    ''' handler runs.
    ''' </summary>
    Private Sub triangle47_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_1.MouseMoveEvent
        triangle47_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle47_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X follows the pointer even while Y is being stepped, so a piece at the top
                    ' edge still slides sideways with the mouse.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_1.Top + 1
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle47_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle47_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' triangle47_2 handler; the same three branches, in the same order, move this piece.
    ''' </summary>
    Private Sub triangle47_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_2.MouseMoveEvent
        triangle47_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle47_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is one field shared by all the handlers, which is why both of its
                    ' coordinates are set here before it is assigned to Location.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_2.Top + 1
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle47_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle47_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle47_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_3.MouseMoveEvent
        triangle47_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Only Top and Left are tested; no branch in this handler compares the piece with
                ' the bottom or right side of Panel1.
                If (triangle47_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_3.Top + 1
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle47_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle47_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle47_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_4.MouseMoveEvent
        triangle47_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle47_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top plus one is computed from this piece alone, so each piece keeps its own
                    ' nudge progress even though formNewPos is shared.
                    formNewPos.Y = triangle47_4.Top + 1
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle47_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle47_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle47_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_5.MouseMoveEvent
        triangle47_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle47_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' In this branch X is the pointer's panel X with no clamp. It can therefore
                    ' drop to 1 or below, which sends later events to the Left test.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_5.Top + 1
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle47_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle47_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle47_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_6.MouseMoveEvent
        triangle47_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle47_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_6.Top + 1
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle47_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle47_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos takes the full pointer point even though the location's X
                    ' came from Left plus one. After a nudge it therefore no longer equals formPos
                    ' on that axis.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' This repeats the drag rules of triangle46_2_MouseMoveEvent for triangle48_1. An edge nudge
    ''' adds one pixel to the piece's own coordinate.
    ''' </summary>
    Private Sub triangle48_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_1.MouseMoveEvent
        triangle48_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Top is tested first, so a piece at both edges, say Top 0 and Left 0, goes to
                ' (pointer X, 1) on this event.
                If (triangle48_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_1.Top + 1
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle48_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Left at 1 the new X is 2, so the following event takes the free-follow
                    ' branch if Top is also above 1.
                    formNewPos.X = triangle48_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' triangle48_2 handler, bound to that piece's MouseMoveEvent and following the triangle46_2
    ''' rules.
    ''' </summary>
    Private Sub triangle48_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_2.MouseMoveEvent
        triangle48_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle48_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_2.Top + 1
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle48_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle48_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is the last step, so the repaint happens after the piece already has
                    ' its new Location and the shared fields are updated.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle48_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_3.MouseMoveEvent
        triangle48_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle48_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_3.Top + 1
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle48_3.Left <= 1) Then
                    ' Entered when Top is above 1 and Left is 1 or less. This includes negative
                    ' Left values left by a pointer dragged to the left of Panel1's client area.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle48_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle48_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_4.MouseMoveEvent
        triangle48_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle48_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_4.Top + 1
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle48_4.Left <= 1) Then
                    ' Y here follows the pointer, so at the left edge the piece can still be
                    ' dragged up and down while it steps right.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle48_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle48_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_5.MouseMoveEvent
        triangle48_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' With the pointer above Panel1, PointToClient gives a negative Y, and the
                ' free-follow branch places the piece there. From the next event on, this branch
                ' steps it down one pixel at a time.
                If (triangle48_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_5.Top + 1
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle48_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle48_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    Private Sub triangle48_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_6.MouseMoveEvent
        triangle48_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle48_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_6.Top + 1
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle48_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle48_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The free-follow repaint is the only Refresh call in this handler, as in each
                    ' of the others.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' This repeats the drag rules of triangle46_2_MouseMoveEvent for triangle49_1. A nudge here
    ''' continues from this piece's own Top or Left.
    ''' </summary>
    Private Sub triangle49_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_1.MouseMoveEvent
        triangle49_1.BringToFront()
        ' The button and flag checks gate all three branches. If either one fails, this piece's
        ' Location, formPos and MouseCurrentPos are left as they were.
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle49_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_1.Top + 1
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle49_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' triangle49_2 handler. On each event that passes both checks, exactly one of the three
    ''' branches moves the piece, picked by Top first and Left second.
    ''' </summary>
    Private Sub triangle49_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_2.MouseMoveEvent
        triangle49_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                If (triangle49_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_2.Top + 1
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle49_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every handler here, this Refresh is reached only when both Top and
                    ' Left are above 1.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

End Class
