' Lets the user drag each of nineteen triangle picture controls around Panel1, with one MouseMove
' handler per piece and the same steps in each. Every handler first raises its piece in z-order.
' It moves the piece only while the event's button value is 1 and the form-level _mouseDown flag
' is set; that flag is read here but never written. The cursor is converted to Panel1 client
' coordinates in the shared MouseNewPos and the target is built in the shared formNewPos. After
' the piece is placed, that placement is copied to formPos and the cursor to MouseCurrentPos. Near
' the top or left edge the piece steps one pixel inward on that axis instead of following the
' cursor, and only the free-moving branch repaints the form.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drags triangle52_4. The fields it writes are the same ones every other handler here writes,
    ''' so after any move they describe whichever piece moved last.
    ''' </summary>
    Private Sub triangle52_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_4.MouseMoveEvent

        ' This runs on every move event over the piece, even with no button held, so just passing
        ' the cursor over it lifts it above overlapping pieces.
        triangle52_4.BringToFront()
        ' The button value is compared for equality, not masked. If another button is held as
        ' well, the value is not 1 and the piece stays put.
        If e.button = 1 Then

            ' A move with button value 1 while _mouseDown is False still raises the piece but
            ' leaves its position unchanged.
            If _mouseDown = True Then

                ' Top is tested before Left. A piece in the top-left corner, with both values at
                ' most 1, takes this branch: X jumps to the cursor while Y only steps.
                If Me.triangle52_4.Top <= 1 Then

                    ' MousePosition is in screen coordinates and PointToClient maps it into
                    ' Panel1's client area. No grab offset is subtracted, so the piece's top-left
                    ' corner goes to the cursor point itself.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the cursor here. It moves one pixel down per move event
                    ' from the piece's own Top, so it cannot move up while this branch holds.
                    ' For example, two events at the edge take Y from 0 to 2.
                    formNewPos.Y = Me.triangle52_4.Top + 1
                    Me.triangle52_4.Location = formNewPos
                    ' formPos and MouseCurrentPos are written on every path that moves the piece,
                    ' so they hold the last placement and the last cursor point.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle52_4.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' This mirrors the top-edge rule on the other axis. X steps right by one from
                    ' the current Left while Y follows the cursor, and this branch is reached only
                    ' when Top is already above 1.
                    formNewPos.X = Me.triangle52_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' Away from both edges the piece tracks the cursor on both axes. For example,
                    ' a cursor at Panel1 (120, 80) puts the piece's top-left at (120, 80).
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the form; the two edge branches change Location
                    ' without calling Refresh.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle52_5. It overwrites the same shared fields, so after a move here
    ''' formPos no longer reflects any other piece.
    ''' </summary>
    Private Sub triangle52_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_5.MouseMoveEvent

        ' The piece is raised before the button and flag checks, so its z-order changes even when
        ' those checks reject the move.
        triangle52_5.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' The threshold includes Top 1. A piece at Top 1 steps to 2, and on the next event
                ' this test fails, so tracking resumes if Left is above 1.
                If Me.triangle52_5.Top <= 1 Then

                    ' The cursor is read in the edge branches too, so MouseCurrentPos still
                    ' records it, although only one of its axes is used for placement.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' As in every handler, the one-pixel step starts from this piece's own Y.
                    formNewPos.Y = Me.triangle52_5.Top + 1
                    Me.triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle52_5.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' The one-pixel step starts from this piece's own X.
                    formNewPos.X = Me.triangle52_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' With Top 5 and Left 9 the piece is clear of both edges, so a cursor at
                    ' Panel1 (40, 60) places it at (40, 60).
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh redraws the form and its child controls at once, on every
                    ' free-moving event.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle52_6.
    ''' </summary>
    Private Sub triangle52_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_6.MouseMoveEvent

        triangle52_6.BringToFront()
        ' If the button test fails, nothing below runs, and the shared position fields keep
        ' whatever the last moving handler stored.
        If e.button = 1 Then

            If _mouseDown = True Then

                ' Vertical cursor movement has no effect in this branch; only horizontal motion is
                ' tracked until Top exceeds 1.
                If Me.triangle52_6.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A negative Top climbs by one per event. For example, Top -10, reached after
                    ' the free branch followed a cursor above the panel, needs twelve events to
                    ' reach 2 and leave this branch.
                    formNewPos.Y = Me.triangle52_6.Top + 1
                    Me.triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle52_6.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' The same counting holds for Left: Left -3 needs five events to reach 2.
                    formNewPos.X = Me.triangle52_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' formNewPos is one shared field, but each branch sets both X and Y, so no
                    ' coordinate from another piece's drag carries over.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints after the move so the form shows the piece at its new place during
                    ' the drag.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle53_1. It repeats the same edge rules, so a change to them has to be
    ''' copied into each handler to keep the pieces alike.
    ''' </summary>
    Private Sub triangle53_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_1.MouseMoveEvent

        triangle53_1.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' The test uses the piece's current Top, not the cursor, so the branch depends on
                ' where the piece sits rather than where the pointer is.
                If Me.triangle53_1.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 and cursor at (70, -30) give Location (70, 1); the cursor's Y
                    ' is ignored.
                    formNewPos.Y = Me.triangle53_1.Top + 1
                    Me.triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle53_1.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Because X comes from Left + 1, dragging sideways does nothing while the
                    ' piece is at Left 1 or less.
                    formNewPos.X = Me.triangle53_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' The cursor point becomes the Location as it stands, so it can be negative or
                    ' beyond Panel1's size if the cursor is outside the panel.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle53_2.
    ''' </summary>
    Private Sub triangle53_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_2.MouseMoveEvent

        triangle53_2.BringToFront()
        If e.button = 1 Then

            ' _mouseDown gates every handler in this class part, so one flag controls dragging for
            ' all pieces.
            If _mouseDown = True Then

                If Me.triangle53_2.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 and cursor at (30, -20) move the piece to (30, 2), not to Y
                    ' -20.
                    formNewPos.Y = Me.triangle53_2.Top + 1
                    Me.triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle53_2.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Top 40, Left 0 and cursor at (-15, 90) move the piece to (1, 90).
                    formNewPos.X = Me.triangle53_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' Example: Top 40, Left 20 and cursor at (-15, 90) match no edge rule, so the
                    ' piece goes to (-15, 90) and the next event takes the Left branch.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle53_3.
    ''' </summary>
    Private Sub triangle53_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_3.MouseMoveEvent

        triangle53_3.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' Only one edge rule applies per event, because the ElseIf is not reached when Top
                ' is 1 or less.
                If Me.triangle53_3.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is stepped from this piece's own Top, so the step stays correct even
                    ' though formNewPos was last filled by another handler.
                    formNewPos.Y = Me.triangle53_3.Top + 1
                    Me.triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle53_3.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' X is stepped from this piece's own Left for the same reason.
                    formNewPos.X = Me.triangle53_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs only after Location, formPos and MouseCurrentPos are all
                    ' updated, so the repaint sees the finished move.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle53_4.
    ''' </summary>
    Private Sub triangle53_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_4.MouseMoveEvent

        triangle53_4.BringToFront()
        ' Button value 1 together with _mouseDown is the only combination that moves the piece;
        ' every other event only raises it.
        If e.button = 1 Then

            If _mouseDown = True Then

                If Me.triangle53_4.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -2 moves to -1, then 0, 1, 2; that is four events before the
                    ' cursor controls Y again.
                    formNewPos.Y = Me.triangle53_4.Top + 1
                    Me.triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle53_4.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left 1 and Top 50 with the cursor at (300, 10) give (2, 10); the
                    ' cursor's X of 300 has no effect this time.
                    formNewPos.X = Me.triangle53_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' Both axes come from the cursor, so the piece can leave the edge zone in one
                    ' event, or re-enter it.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle53_5.
    ''' </summary>
    Private Sub triangle53_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_5.MouseMoveEvent

        triangle53_5.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' Once the piece is at Top 1 or less, the cursor cannot lift it further, because Y
                ' only grows by one per event in this branch.
                If Me.triangle53_5.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y depends only on the old Top, not on how far the cursor moved.
                    formNewPos.Y = Me.triangle53_5.Top + 1
                    Me.triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle53_5.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Each event adds exactly one pixel to Left, whatever the cursor does.
                    formNewPos.X = Me.triangle53_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free branch calls Refresh, so moves along an edge repaint less of
                    ' the form.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle53_6.
    ''' </summary>
    Private Sub triangle53_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_6.MouseMoveEvent

        triangle53_6.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' A piece dropped with Top at most 1 stays there until the next drag event pushes
                ' it inward.
                If Me.triangle53_6.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 with the cursor at (12, 400) gives (12, 2); the large cursor
                    ' Y is not used.
                    formNewPos.Y = Me.triangle53_6.Top + 1
                    Me.triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle53_6.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left 0, Top 20 and cursor at (-40, 25) give (1, 25).
                    formNewPos.X = Me.triangle53_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' Example: Top 3, Left 3 and cursor at (0, 0) place the piece at (0, 0),
                    ' inside both edge zones, and the next event takes the Top branch.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle54_1.
    ''' </summary>
    Private Sub triangle54_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_1.MouseMoveEvent

        triangle54_1.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' The edge tests read Top and Left before anything is written, so they see the
                ' position left by the previous event.
                If Me.triangle54_1.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This step is the same in every handler, so all pieces leave the top edge at
                    ' the same rate of one pixel per event.
                    formNewPos.Y = Me.triangle54_1.Top + 1
                    Me.triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle54_1.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left -1 reaches 2 after three events, and the cursor then controls
                    ' X again.
                    formNewPos.X = Me.triangle54_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint on each free move; a fast drag fires it on every event.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle54_2.
    ''' </summary>
    Private Sub triangle54_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_2.MouseMoveEvent

        triangle54_2.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' Because X follows the cursor here, the piece can sit at Left 1 or less while Top
                ' still decides the branch.
                If Me.triangle54_2.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 and cursor at (0, 0) give (0, 1), inside both edge zones, and
                    ' this branch applies again next time.
                    formNewPos.Y = Me.triangle54_2.Top + 1
                    Me.triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle54_2.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Top 2, Left 1 and cursor at (8, 8) give (2, 8); the piece is now
                    ' clear of both edge tests.
                    formNewPos.X = Me.triangle54_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' The cursor point is assigned whole, so the drag keeps no memory of earlier
                    ' cursor positions.
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle54_3.
    ''' </summary>
    Private Sub triangle54_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_3.MouseMoveEvent

        triangle54_3.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' Top and Left are in the piece's parent coordinates, while the cursor point is in
                ' Panel1 client coordinates.
                If Me.triangle54_3.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -5 needs seven events to reach 2.
                    formNewPos.Y = Me.triangle54_3.Top + 1
                    Me.triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle54_3.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left 1 reaches 2 in one event, and the next event leaves this
                    ' branch if Top is above 1.
                    formNewPos.X = Me.triangle54_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Each free move event redraws the form once.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle54_4.
    ''' </summary>
    Private Sub triangle54_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_4.MouseMoveEvent

        triangle54_4.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' A piece at Top 1 or less with Left above 1 still takes this branch; the Left
                ' test is never reached.
                If Me.triangle54_4.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 and cursor at (55, 55) give (55, 2).
                    formNewPos.Y = Me.triangle54_4.Top + 1
                    Me.triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle54_4.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left 0, Top 9 and cursor at (33, -6) give (1, -6), and the next
                    ' event takes the Top branch.
                    formNewPos.X = Me.triangle54_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh happens after the shared fields are updated for triangle54_4.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle54_5.
    ''' </summary>
    Private Sub triangle54_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_5.MouseMoveEvent

        triangle54_5.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' The edge zone is 1 pixel or less, so a piece at Top 2 is already outside it.
                If Me.triangle54_5.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 and cursor at (90, 14) give (90, 1).
                    formNewPos.Y = Me.triangle54_5.Top + 1
                    Me.triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle54_5.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left -4 needs six events to reach 2.
                    formNewPos.X = Me.triangle54_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only free moves reach this repaint.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle54_6.
    ''' </summary>
    Private Sub triangle54_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_6.MouseMoveEvent

        triangle54_6.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' The condition is re-checked on each event, so the piece switches branches as
                ' soon as its Top passes 1.
                If Me.triangle54_6.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1, then 2; the cursor controls Y again from the second event
                    ' after.
                    formNewPos.Y = Me.triangle54_6.Top + 1
                    Me.triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle54_6.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left 1 with the cursor at (-50, 70) gives (2, 70).
                    formNewPos.X = Me.triangle54_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint after a free move.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle55_1.
    ''' </summary>
    Private Sub triangle55_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_1.MouseMoveEvent

        triangle55_1.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' Top is checked first here too, so the corner case goes to this branch.
                If Me.triangle55_1.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -1 and cursor at (4, 4) give (4, 0).
                    formNewPos.Y = Me.triangle55_1.Top + 1
                    Me.triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle55_1.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left 0 and cursor at (3, 40) give (1, 40); the cursor's X of 3 is
                    ' ignored.
                    formNewPos.X = Me.triangle55_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint for the free-moving case.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle55_2.
    ''' </summary>
    Private Sub triangle55_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_2.MouseMoveEvent

        triangle55_2.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' Edge handling depends only on this piece's position, so other pieces' positions
                ' play no part.
                If Me.triangle55_2.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 reaches 2 after two events.
                    formNewPos.Y = Me.triangle55_2.Top + 1
                    Me.triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle55_2.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left -2 reaches 2 after four events.
                    formNewPos.X = Me.triangle55_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint after tracking the cursor.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle55_3.
    ''' </summary>
    Private Sub triangle55_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_3.MouseMoveEvent

        triangle55_3.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' The Top branch sets X from the cursor, so a piece at the top edge can still
                ' slide sideways.
                If Me.triangle55_3.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 and cursor at (61, 5) give (61, 2).
                    formNewPos.Y = Me.triangle55_3.Top + 1
                    Me.triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle55_3.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left 1 and cursor at (9, 77) give (2, 77).
                    formNewPos.X = Me.triangle55_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh follows only the free move.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same drag for triangle55_4, the last handler in this class part.
    ''' </summary>
    Private Sub triangle55_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_4.MouseMoveEvent

        triangle55_4.BringToFront()
        If e.button = 1 Then

            If _mouseDown = True Then

                ' As in every handler, reaching this test requires button value 1 and _mouseDown
                ' True.
                If Me.triangle55_4.Top <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 and cursor at (15, 200) give (15, 1).
                    formNewPos.Y = Me.triangle55_4.Top + 1
                    Me.triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf Me.triangle55_4.Left <= 1 Then

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' Example: Left -1 and cursor at (500, 18) give (0, 18).
                    formNewPos.X = Me.triangle55_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is repainted after the piece follows the cursor.
                    Me.Refresh()

                End If

            End If

        End If

    End Sub

End Class
