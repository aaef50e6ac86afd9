' Drags nineteen triangle pieces, triangle46_2 through triangle49_2, across Panel1 while button
' value 1 is held, with one MouseMoveEvent handler per piece and bodies that differ only in the
' piece name. Each handler raises its piece, checks e.button and the form-level _mouseDown flag,
' then takes one of three placements: a 1-pixel downward nudge when Top is at most 1, a 1-pixel
' rightward nudge when Left is at most 1, or the pointer's position. All handlers write the same
' shared fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so these hold whatever the
' last moved piece left.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Repositions triangle46_2 on each mouse move during a drag. The piece's own Top and Left, not
    ''' the pointer, choose the branch, so the choice depends on where the previous event left the
    ''' piece.
    ''' </summary>
    Private Sub triangle46_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_2.MouseMoveEvent
        ' Runs before the button and flag checks, so moving the pointer over the piece with no
        ' button held still raises it above its sibling controls.
        triangle46_2.BringToFront()
        ' Only button value 1 moves the piece; any other value skips the whole body.
        If e.button = 1 Then
            ' _mouseDown is read here but not set in any of these handlers; it is one flag shared
            ' by all nineteen pieces, and when it is False the piece is only raised.
            If _mouseDown Then
                ' Top is tested before Left, so a piece in the corner, e.g. at (0, 0), takes this
                ' branch: Y becomes 1 and X jumps to the pointer, and the Left nudge cannot run
                ' until Top exceeds 1.
                If triangle46_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still tracks the pointer here, so the piece slides sideways freely along
                    ' the top strip while its Y creeps down.
                    formNewPos.X = MouseNewPos.X
                    ' Near the top, Y is not taken from the pointer. It is pushed 1 pixel down
                    ' from the piece's own Top, so each move event while in this zone adds exactly 1
                    ' pixel, however far the pointer travels.
                    formNewPos.Y = triangle46_2.Top + 1
                    triangle46_2.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated in every branch but not read in
                    ' these handlers; they keep the last placement and the last pointer position
                    ' for other code on the form.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_2.Left <= 1 Then
                    ' Near the left edge, X is pushed 1 pixel right from the piece's own Left per
                    ' move event, while Y still follows the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X comes from this piece's own Left. Starting from (0, 80),
                    ' two move events in this branch give X = 1, 2.
                    formNewPos.X = triangle46_2.Left + 1
                    ' Y follows the pointer as in the free branch, so vertical dragging along the
                    ' left strip is unaffected.
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' In the free branch both coordinates come from MousePosition in Panel1. The
                    ' pointer's position becomes the piece's top-left corner, with no grab offset
                    ' kept.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free branch forces a repaint of the whole form; the two edge
                    ' branches set Location without calling Refresh.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same placement rule for triangle46_3. Trace of the top zone: from Top 0 the first event sets
    ''' Y to 1, the second sees Top 1, still inside the zone, and sets Y to 2, and the third falls
    ''' through to the Left or free branch.
    ''' </summary>
    Private Sub triangle46_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_3.MouseMoveEvent
        triangle46_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The bound is inclusive: Top 1 still counts as the top zone, Top 2 does not.
                If triangle46_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle46_3.Top + 1
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left 1 is inside the zone too, so from Left 0 it takes two events, giving X
                    ' 1 and then X 2, before the piece moves freely on both axes.
                    formNewPos.X = triangle46_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MousePosition is in screen coordinates; PointToClient turns it into Panel1's
                    ' client coordinates before it becomes the new Location.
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
    ''' Handler for triangle46_4, same rule. A negative Top also counts as the top zone: from Top -3
    ''' the piece needs five move events, Y -2, -1, 0, 1, 2, before it leaves it, whatever the
    ''' pointer does.
    ''' </summary>
    Private Sub triangle46_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_4.MouseMoveEvent
        triangle46_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle46_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle46_4.Top + 1
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle46_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' If the pointer is at Panel1 (150, 0), the piece lands with Top 0, so the
                    ' next move event takes the top-zone branch and nudges it to Top 1.
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle46_5, same rule. From the previous event only the piece's current Top
    ''' and Left are read; nothing else carried over decides the new position.
    ''' </summary>
    Private Sub triangle46_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_5.MouseMoveEvent
        triangle46_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle46_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is shared by all handlers, but each branch assigns both X and Y
                    ' before Location is set, so a value left by another piece's handler never
                    ' reaches this piece.
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle46_5.Top + 1
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_5.Left <= 1 Then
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
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle46_6, same rule. In the top zone the pointer's Y is read but discarded:
    ''' with the piece at (10, 1) and the pointer at Panel1 (40, 300), the result is (40, 2), not
    ''' (40, 300).
    ''' </summary>
    Private Sub triangle46_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_6.MouseMoveEvent
        triangle46_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle46_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle46_6.Top + 1
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left-zone example: piece at (1, 50), pointer at (200, 90) gives (2, 90), so
                    ' Y follows the pointer and X ignores it.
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
    ''' Handler for triangle47_1, same rule. The piece leaves an edge zone only by its own +1 steps,
    ''' so pointer tracking on both axes resumes once Top and Left both exceed 1.
    ''' </summary>
    Private Sub triangle47_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_1.MouseMoveEvent
        triangle47_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test looks at this piece only; another piece's position has no effect on
                ' which branch runs here.
                If triangle47_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle47_1.Top + 1
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_1.Left <= 1 Then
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
    ''' Handler for triangle47_2, same rule. Setting Location moves the control at once, so the Top
    ''' and Left read on the next event already include this event's nudge.
    ''' </summary>
    Private Sub triangle47_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_2.MouseMoveEvent
        triangle47_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle47_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle47_2.Top + 1
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left is read before the new Location is set, so the step is taken from the
                    ' position before this event.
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

    ''' <summary>
    ''' Handler for triangle47_3, same rule. BringToFront changes only the z-order, so it leaves the
    ''' Top and Left tested below unchanged.
    ''' </summary>
    Private Sub triangle47_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_3.MouseMoveEvent
        triangle47_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle47_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle47_3.Top + 1
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_3.Left <= 1 Then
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

    ''' <summary>
    ''' Handler for triangle47_4, same rule. Its effects are the piece's z-order, its Location, the
    ''' shared position fields and, in the free branch, a form repaint.
    ''' </summary>
    Private Sub triangle47_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_4.MouseMoveEvent
        triangle47_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle47_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle47_4.Top + 1
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_4.Left <= 1 Then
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
                    ' Refresh runs on every free-branch move, so a long drag repaints the form
                    ' once per move event.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle47_5, same rule. With button value 1 held but _mouseDown False, the
    ''' handler only calls BringToFront and the piece stays where it is.
    ''' </summary>
    Private Sub triangle47_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_5.MouseMoveEvent
        triangle47_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle47_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle47_5.Top + 1
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_5.Left <= 1 Then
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

    ''' <summary>
    ''' Handler for triangle47_6, same rule. Only Top and Left enter the zone tests; the piece's
    ''' width and height play no part in choosing a branch.
    ''' </summary>
    Private Sub triangle47_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_6.MouseMoveEvent
        triangle47_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle47_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle47_6.Top + 1
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The nudge adds exactly 1 to Left on each event, independent of how far the
                    ' pointer moved horizontally since the last one.
                    formNewPos.X = triangle47_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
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
    ''' Handler for triangle48_1, same rule. Pointer coordinates can be negative when the pointer is
    ''' left of or above Panel1, e.g. (-20, 40); the free branch then places the piece at Left -20,
    ''' and the next event, seeing Left at most 1, steps X up to -19.
    ''' </summary>
    Private Sub triangle48_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_1.MouseMoveEvent
        triangle48_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle48_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle48_1.Top + 1
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Handler for triangle48_2, same rule. MouseNewPos is refreshed at the start of every branch,
    ''' so it always holds this event's pointer, even where only one of its coordinates is used.
    ''' </summary>
    Private Sub triangle48_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_2.MouseMoveEvent
        triangle48_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle48_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle48_2.Top + 1
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_2.Left <= 1 Then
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
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle48_3, same rule. Each reference to triangle48_3 in this body and in its
    ''' Handles clause must be renamed together in any copy, or the handler would test one control
    ''' and move another.
    ''' </summary>
    Private Sub triangle48_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_3.MouseMoveEvent
        triangle48_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle48_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle48_3.Top + 1
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_3.Left <= 1 Then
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

    ''' <summary>
    ''' Handler for triangle48_4, same rule. The three branches are exclusive and each ends by
    ''' storing formNewPos and MouseNewPos, so exactly one Location change happens per qualifying
    ''' event.
    ''' </summary>
    Private Sub triangle48_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_4.MouseMoveEvent
        triangle48_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle48_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle48_4.Top + 1
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_4.Left <= 1 Then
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

    ''' <summary>
    ''' Handler for triangle48_5, same rule. A piece placed at Panel1 (1, 1) by the free branch
    ''' takes the top branch next, since Top 1 is inside the zone, and moves to Y 2 with X from the
    ''' pointer.
    ''' </summary>
    Private Sub triangle48_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_5.MouseMoveEvent
        triangle48_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle48_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle48_5.Top + 1
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_5.Left <= 1 Then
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

    ''' <summary>
    ''' Handler for triangle48_6, same rule. When neither edge zone applies, the new Location equals
    ''' the pointer's Panel1 position exactly, so a pointer at (75, 60) puts the piece's corner at
    ''' (75, 60).
    ''' </summary>
    Private Sub triangle48_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_6.MouseMoveEvent
        triangle48_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle48_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle48_6.Top + 1
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_6.Left <= 1 Then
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
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle49_1, same rule. The Top test runs on every qualifying event, so a piece
    ''' dragged back up to Top 0 or 1 re-enters the top zone and is nudged again.
    ''' </summary>
    Private Sub triangle49_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_1.MouseMoveEvent
        triangle49_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle49_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle49_1.Top + 1
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_1.Left <= 1 Then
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
    ''' Handler for triangle49_2, same rule. Because all handlers share _mouseDown, the flag alone
    ''' does not tell which piece is being dragged; each handler reacts only to move events raised
    ''' by its own piece.
    ''' </summary>
    Private Sub triangle49_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_2.MouseMoveEvent
        triangle49_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle49_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Increments the piece's own Top.
                    formNewPos.Y = triangle49_2.Top + 1
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_2.Left <= 1 Then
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
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
