' Lets the user drag triangle pieces inside Panel1 with the mouse, through one MouseMove handler
' per piece, each applying the same three-way rule. Every handler first raises its piece. Only
' while the reported button code is 1 and the shared _mouseDown flag is True does it then pick a
' branch. A piece whose Top is at most 1 follows the cursor horizontally and steps down one pixel;
' one whose Left is at most 1 follows vertically and steps right one pixel; any other piece jumps
' so its top-left corner sits on the cursor. All handlers write the same shared fields
' MouseNewPos, formNewPos, formPos and MouseCurrentPos, so after any move they describe whichever
' piece moved last.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for every mouse move over the piece, with or without a button held; the piece changes
    ''' position only when the button code is 1 and _mouseDown is True, and otherwise the handler
    ''' just raises it.
    ''' </summary>
    Private Sub triangle20_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_6.MouseMoveEvent
        ' Placed before any button check, so merely hovering over the piece lifts it above
        ' overlapping siblings in the z-order.
        triangle20_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is tested before Left, so a piece in the top-left corner (Top 0, Left 0)
                ' takes this branch first: X follows the cursor while Y becomes 1.
                If (triangle20_6.Top) <= 1 Then
                    ' Converts the screen cursor position from Control.MousePosition into Panel1
                    ' client coordinates; the result becomes the piece's Location, which is read
                    ' in its parent's coordinates, so the two line up only when that parent is
                    ' Panel1.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the cursor here. It grows by 1 from the piece's own Top on
                    ' each move event. Example: a Top of 0 gives 1, then 2 on the next
                    ' event, when the piece's Top exceeds 1 and the branch stops
                    ' applying.
                    formNewPos.Y = triangle20_6.Top + 1
                    ' Location takes both coordinates in one assignment, so the piece moves once
                    ' rather than once per axis.
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle20_6.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: a Left of 0 becomes 1. Repeated events step it right until
                    ' Left exceeds 1.
                    formNewPos.X = triangle20_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The free branch puts the piece's top-left corner, not the point that was
                    ' grabbed, on the cursor. Example: a cursor at Panel1 point (120, 80) gives
                    ' Left 120 and Top 80, whichever part of the piece was clicked.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch forces an immediate repaint of the whole form; the two edge
                    ' branches leave redrawing to the normal paint cycle.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors triangle20_6_MouseMoveEvent for triangle21_1 and reads and writes the same shared
    ''' position fields.
    ''' </summary>
    Private Sub triangle21_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_1.MouseMoveEvent
        triangle21_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A negative Top also lands here and climbs one pixel per event: Top -3 becomes
                ' -2, then -1, 0, 1 and 2, after which the left-edge or free branch takes over.
                If (triangle21_1.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each edge step adds exactly 1, so how quickly the piece leaves the edge
                    ' depends on how many move events arrive, not on how far the cursor travels.
                    formNewPos.Y = triangle21_1.Top + 1
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle21_1.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X ignores the cursor in this branch, though MouseNewPos.X has just been
                    ' read; only its Y is used.
                    formNewPos.X = triangle21_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos still receives the full cursor point, so after an edge step
                    ' it can differ from the piece's Location by far more than one pixel.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the whole form, not just Panel1, on every free-drag event.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rule as triangle20_6_MouseMoveEvent, applied to triangle21_2. Its edge steps also
    ''' build on its own Top or Left.
    ''' </summary>
    Private Sub triangle21_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_2.MouseMoveEvent
        triangle21_2.BringToFront()
        ' Only the exact code 1 passes; any other button value leaves the piece in place, though
        ' BringToFront has already run.
        If e.button = 1 Then
            ' _mouseDown is a form-level flag that this handler never sets; while it is False,
            ' moves with button code 1 still do nothing beyond raising the piece.
            If _mouseDown Then
                If (triangle21_2.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_2.Top + 1
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle21_2.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: Left -2 gives X = -1 while Y tracks the cursor; three more events
                    ' bring Left to 2 and end this branch.
                    formNewPos.X = triangle21_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    ' formPos takes the value just applied to Location, so it always equals the
                    ' piece's position right after this assignment.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle21_3.
    ''' </summary>
    Private Sub triangle21_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_3.MouseMoveEvent
        triangle21_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Edge tests use the piece's current Top and Left, not the cursor, so dragging the
                ' cursor above the panel does not affect Y while the piece's Top stays at most 1.
                If (triangle21_3.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_3.Top + 1
                    ' formNewPos is shared by all handlers, but both X and Y are written just
                    ' above, so nothing left from another piece's move reaches this Location.
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle21_3.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle21_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Both coordinates come straight from the cursor, so a cursor outside Panel1
                    ' gives a negative or oversized Location; on the next event the edge tests
                    ' catch a negative Top or Left.
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle21_4.
    ''' </summary>
    Private Sub triangle21_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_4.MouseMoveEvent
        triangle21_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle21_4.Top) <= 1 Then
                    ' The cursor is read afresh instead of from the event arguments, so the
                    ' position used is wherever the pointer is when the handler runs.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 gives Y = 2, and on the next event Top 2 fails the test, so a
                    ' piece spends at most two events in this branch once its Top is 0.
                    formNewPos.Y = triangle21_4.Top + 1
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle21_4.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle21_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Whatever the branch, MouseCurrentPos ends as the cursor point and formPos as
                    ' the applied Location, in that order.
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle21_5.
    ''' </summary>
    Private Sub triangle21_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_5.MouseMoveEvent
        triangle21_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' This branch does not look at Left, so a piece at Top 0 can be pulled further
                ' left. Example: a cursor X of -10 gives Left -10 with Top 1, then Top 2; from
                ' there the left-edge branch steps Left back up one pixel per event.
                If (triangle21_5.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_5.Top + 1
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle21_5.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The step builds on this piece's own Left, never on formNewPos from an
                    ' earlier event, so other pieces' moves cannot shift it.
                    formNewPos.X = triangle21_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    ' Both shared fields are overwritten on every accepted move, so they hold no
                    ' history, only the latest placement.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle21_6.
    ''' </summary>
    Private Sub triangle21_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_6.MouseMoveEvent
        ' Raising the piece on each move event keeps the dragged piece drawn above any piece it
        ' passes over.
        triangle21_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The threshold includes 1, so Top values of 1, 0 and anything negative all take
                ' this branch.
                If (triangle21_6.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_6.Top + 1
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle21_6.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: Left 1 becomes 2, so the next event falls through to the free
                    ' branch if Top is also above 1.
                    formNewPos.X = triangle21_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rule as triangle20_6_MouseMoveEvent, applied to triangle22_1. Its edge steps also
    ''' build on its own Top or Left.
    ''' </summary>
    Private Sub triangle22_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_1.MouseMoveEvent
        ' Same raise-then-check order as in the other handlers, so the z-order changes even when
        ' the move is ignored.
        triangle22_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle22_1.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is stepped from the piece's current Top, so two events in a row each add
                    ' one, not both to the same starting value.
                    formNewPos.Y = triangle22_1.Top + 1
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle22_1.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' When neither edge test fires, the piece follows the cursor on both axes.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the shared-field updates, so anything drawn during it
                    ' sees the new formPos and MouseCurrentPos.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle22_2.
    ''' </summary>
    Private Sub triangle22_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_2.MouseMoveEvent
        triangle22_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Because this test runs before the Left test, a piece near both edges leaves the
                ' top band first and only then the left band.
                If (triangle22_2.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_2.Top + 1
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle22_2.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left-edge step: the piece moves one pixel right per event while Y copies the
                    ' cursor's Panel1 Y.
                    formNewPos.X = triangle22_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The edge branches above make no call like this, so a slide along an edge
                    ' redraws only through the normal paint cycle.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle22_3.
    ''' </summary>
    Private Sub triangle22_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_3.MouseMoveEvent
        triangle22_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle22_3.Top) <= 1 Then
                    ' The cursor point is computed the same way in all three branches; only which
                    ' of its coordinates is kept differs.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_3.Top + 1
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle22_3.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: a piece at Left 0, Top 40 with the cursor at Panel1 Y 60 moves to
                    ' (1, 60).
                    formNewPos.X = triangle22_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos equals the new Location here, because the free branch copies
                    ' both coordinates from the cursor.
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle22_4.
    ''' </summary>
    Private Sub triangle22_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_4.MouseMoveEvent
        triangle22_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle22_4.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 and cursor X 75 give Location (75, 1).
                    formNewPos.Y = triangle22_4.Top + 1
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle22_4.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_4.Left + 1
                    ' Y here depends only on the cursor, so the piece can go below Panel1's
                    ' visible area if the cursor does.
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle22_5.
    ''' </summary>
    Private Sub triangle22_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_5.MouseMoveEvent
        triangle22_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A piece that enters this band by free dragging, say with the cursor at Panel1 Y
                ' 0, is nudged back down one pixel on each following event.
                If (triangle22_5.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_5.Top + 1
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle22_5.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The +1 is added to the value Left holds at this moment, not to the previous
                    ' formNewPos.
                    formNewPos.X = triangle22_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rule as triangle20_6_MouseMoveEvent, applied to triangle22_6. Its edge steps also
    ''' build on its own Top or Left.
    ''' </summary>
    Private Sub triangle22_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_6.MouseMoveEvent
        triangle22_6.BringToFront()
        ' Same button gate as the other handlers: without code 1 the shared position fields stay
        ' untouched.
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle22_6.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Same top-edge step as the other pieces: Top 0 gives 1, and Top 1 gives 2.
                    formNewPos.Y = triangle22_6.Top + 1
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle22_6.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints after triangle22_6 takes its new Location.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle23_1.
    ''' </summary>
    Private Sub triangle23_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_1.MouseMoveEvent
        triangle23_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A piece whose Top is at most 1 never reaches the free branch on that event, so
                ' it cannot jump straight to the cursor's Y.
                If (triangle23_1.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_1.Top + 1
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle23_1.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Only the left-edge branch writes a stepped X; the other two take X from the
                    ' cursor.
                    formNewPos.X = triangle23_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    ' This overwrites whatever cursor point the last move of any piece left in
                    ' MouseCurrentPos.
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle23_2.
    ''' </summary>
    Private Sub triangle23_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_2.MouseMoveEvent
        ' Raises the piece before the button check, so the piece moves to the front even when no
        ' button is held.
        triangle23_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle23_2.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 1 gives 2, which passes neither edge test on the next event unless Left
                    ' is at most 1.
                    formNewPos.Y = triangle23_2.Top + 1
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle23_2.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Location here is exactly the cursor point in Panel1 coordinates.
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle23_3.
    ''' </summary>
    Private Sub triangle23_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_3.MouseMoveEvent
        triangle23_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test reads the piece's live Top, which already holds the value set on the
                ' previous event.
                If (triangle23_3.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_3.Top + 1
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle23_3.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: Left 0 gives 1; on the next event Left 1 gives 2, and the branch
                    ' then stops applying.
                    formNewPos.X = triangle23_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Runs only for a free move, after both shared fields are current.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle23_4.
    ''' </summary>
    Private Sub triangle23_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_4.MouseMoveEvent
        triangle23_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top and Left are tested separately; no branch checks both, so a piece at the
                ' corner is handled by the top rule alone.
                If (triangle23_4.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_4.Top + 1
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle23_4.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Applies the left-edge step with Y from the cursor in a single Location
                    ' assignment.
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rule as triangle20_6_MouseMoveEvent, applied to triangle23_5. Its edge steps also
    ''' build on its own Top or Left.
    ''' </summary>
    Private Sub triangle23_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_5.MouseMoveEvent
        triangle23_5.BringToFront()
        ' The button value comes from the control's own event arguments, compared against 1
        ' exactly.
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle23_5.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows from triangle23_5's own Top, as in the other handlers.
                    formNewPos.Y = triangle23_5.Top + 1
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle23_5.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Forces an immediate redraw of the form after a free move.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as triangle20_6_MouseMoveEvent, applied to triangle23_6.
    ''' </summary>
    Private Sub triangle23_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_6.MouseMoveEvent
        triangle23_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Once Top is above 1, only Left decides between the edge step and the free move.
                If (triangle23_6.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_6.Top + 1
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle23_6.Left) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: Left -1 gives 0, then 1, then 2, after which free dragging resumes.
                    formNewPos.X = triangle23_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Moves triangle23_6 so its top-left corner sits on the cursor.
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only a free move of triangle23_6 triggers this repaint.
                    Me.Refresh
                End If
            End If
        End If
    End Sub
End Class
