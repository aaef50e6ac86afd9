' Makes triangle pieces follow the cursor while the player drags them with the left button, using
' one handler per piece (nineteen in all) that repeats the same three-way rule. A move event first
' lifts the piece above its siblings. Then, only while button value 1 is reported and the shared
' _mouseDown flag is true, the handler reads the cursor in Panel1's client coordinates. A piece
' whose Top is at most 1 keeps tracking the cursor on X but creeps down one pixel per event.
' Otherwise, a piece whose Left is at most 1 creeps right while tracking Y. In every other case
' the piece's top-left jumps to the cursor and the form repaints. Each branch records the placed
' point in formPos and the cursor point in MouseCurrentPos, which are fields shared by all the
' handlers and never read back by them.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region " plateaux replacés par le joueur "

    ''' <summary>
    ''' Handles moves over triangle43_1 only; sender is ignored because the piece is named directly.
    ''' The new position comes from where the piece already is and where the cursor is now, not from
    ''' a delta against MouseCurrentPos.
    ''' </summary>
    Private Sub triangle43_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_1.MouseMoveEvent
        ' Runs before any button test, so merely hovering over the piece with no button held still
        ' lifts it above overlapping pieces.
        triangle43_1.BringToFront()
        ' Value 1 is the left button in the ActiveX mouse-button mask. A right-button drag, or a
        ' left+right chord reporting 3, fails this test and leaves the piece where it is.
        If e.button = 1 Then
            ' These handlers never change _mouseDown. A left-button move while the flag is False
            ' does nothing beyond the BringToFront above.
            If _mouseDown Then
                ' Top is tested before Left, so a piece at Top 0 and Left 0 gets only its Y
                ' nudged. The Left branch can run only after Top has reached 2, and only while
                ' Left is still at most 1.
                If triangle43_1.Top <= 1 Then
                    ' Converts the screen position to Panel1 client coordinates. For example, a
                    ' cursor at screen (500, 300) over a panel whose client origin is at screen
                    ' (200, 100) gives (300, 200).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X still follows the cursor in this branch, so the piece slides sideways
                    ' freely while it is held at the top edge.
                    formNewPos.X = MouseNewPos.X
                    ' Y grows by one per move event instead of jumping to the cursor. If the piece's
                    ' Top is 0, this event places the piece at 1 and the next at 2, for
                    ' as long as the test above keeps holding.
                    formNewPos.Y = triangle43_1.Top + 1
                    ' formNewPos is one structure field shared by every handler. Both X and Y are
                    ' written before each assignment to Location, so a value left by another
                    ' piece's drag never carries over.
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Same nudge on X. A Left of 1 becomes 2 here, while Y tracks the
                    ' cursor.
                    formNewPos.X = triangle43_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free-drag branch repaints the whole form. The two edge branches
                    ' rely on the Location change alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle43_2 by the same rule. Worked case: with Top 1, Left 40 and the cursor at (90,
    ''' 25), the top branch places the piece at (90, 2). The next event, with the cursor at (95,
    ''' 30), finds Top 2 and drops the piece at (95, 30).
    ''' </summary>
    Private Sub triangle43_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_2.MouseMoveEvent
        triangle43_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle43_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top is at most 1 here, so the new Y is at most 2, and a single event never
                    ' lifts the piece more than one pixel past the threshold.
                    formNewPos.Y = triangle43_2.Top + 1
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A Left of -4 climbs to -3, -2, -1, 0, 1 and then 2, which takes six move
                    ' events before the free-drag branch can run.
                    formNewPos.X = triangle43_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The converted cursor point becomes the Location as it is. The piece's
                    ' top-left corner, not the spot where it was grabbed, goes under the cursor,
                    ' so the first move of a drag shifts the piece by the grab offset.
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and its children and repaints them at once,
                    ' before the handler returns.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle43_3 by the same rule. The position fields of e are not used; the cursor is
    ''' read from Control.MousePosition instead.
    ''' </summary>
    Private Sub triangle43_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_3.MouseMoveEvent
        triangle43_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Worked case for a negative Top: a Top of -2 steps to -1, 0, 1 and then 2, taking
                ' four events before the cursor's Y is used again.
                If triangle43_3.Top <= 1 Then
                    ' Control.MousePosition is sampled when the handler runs, so if move events
                    ' pile up, the piece goes to the newest cursor point rather than the one the
                    ' event carried.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_3.Top + 1
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle43_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_3.Location = formNewPos
                    ' After this branch, formPos and MouseCurrentPos hold the same point. After an
                    ' edge branch they differ on the nudged axis: a cursor at (90, 25) with Top 1
                    ' leaves formPos at (90, 2) and MouseCurrentPos at (90, 25).
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle43_4 by the triangle43_1 rules. The edge nudge builds on the piece's
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle43_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_4.MouseMoveEvent
        ' Lifting the piece first means a piece that has been covered by another comes back on top
        ' as soon as the cursor crosses it.
        triangle43_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 counts as being at the edge. One event moves the piece to 2,
                ' and the following event takes another branch.
                If triangle43_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_4.Top + 1
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_4.Left <= 1 Then
                    ' Worked case: with Left 0 and the cursor at (15, 80), the piece goes to (1,
                    ' 80). The next event finds Left 1 and moves it to (2, cursor Y).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle43_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the Location change, so the form is redrawn with the
                    ' piece already at the cursor.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle43_5 by the same rule, with the button and _mouseDown gates checked in that
    ''' order.
    ''' </summary>
    Private Sub triangle43_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_5.MouseMoveEvent
        triangle43_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test reads the Top that the previous event wrote, so the one-pixel nudges
                ' chain from event to event rather than from the cursor.
                If triangle43_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With the cursor above the panel at (60, -30) and Top 1, this gives (60, 2).
                    ' MouseCurrentPos still records (60, -30).
                    formNewPos.Y = triangle43_5.Top + 1
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle43_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    ' The cursor point is stored even though the piece ignored the cursor's X in
                    ' this branch, so MouseCurrentPos can sit well away from the piece.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle43_6 by the same rule; only the piece it names differs.
    ''' </summary>
    Private Sub triangle43_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_6.MouseMoveEvent
        triangle43_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Comparing with <= rather than = lets a Top of 0 or below still enter this branch
                ' and climb toward 2.
                If triangle43_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_6.Top + 1
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle43_6.Left + 1
                    ' Y comes straight from the cursor, so vertical dragging stays free while the
                    ' piece is held at the left edge.
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint happens on every free-drag event, so each such move redraws the
                    ' whole form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle44_1 by the same rule; sender is not consulted.
    ''' </summary>
    Private Sub triangle44_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_1.MouseMoveEvent
        triangle44_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Worked case with both edges low: Top 0, Left 0, cursor (30, 30). The piece goes
                ' to (30, 1), then (cursor X, 2), and only after that can the Left or free branch
                ' apply.
                If triangle44_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The nudge builds on this piece's own Top, not on formPos, which may hold
                    ' another piece's last position.
                    formNewPos.Y = triangle44_1.Top + 1
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle44_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints, so the screen may lag during edge nudges until a
                    ' later event reaches here.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle44_2 by the same rule.
    ''' </summary>
    Private Sub triangle44_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_2.MouseMoveEvent
        triangle44_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' When both Top and Left are at most 1, this branch wins and the piece's Left then
                ' follows the cursor's X.
                If triangle44_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_2.Top + 1
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left is at most 1 here, so the new X is at most 2.
                    formNewPos.X = triangle44_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' With the cursor at Panel1 point (140, 220), the piece's top-left becomes
                    ' (140, 220).
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle44_3 by the same rule; a left-button move with _mouseDown False only lifts the
    ''' piece.
    ''' </summary>
    Private Sub triangle44_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_3.MouseMoveEvent
        triangle44_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of 1 yields 2 in one event, and a Top of 0 needs two events.
                If triangle44_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_3.Top + 1
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The cursor's X is discarded here while its Y is used, the reverse of the
                    ' top-edge branch.
                    formNewPos.X = triangle44_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle44_4 by the same rule.
    ''' </summary>
    Private Sub triangle44_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_4.MouseMoveEvent
        triangle44_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Evaluated on every move event while the left button is held, so the nudge speed
                ' depends on how often move events arrive, not on how far the cursor travels.
                If triangle44_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_4.Top + 1
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle44_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The location is taken as the panel-client point with no bounds check, so it
                    ' can be negative or beyond the panel's size.
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle44_5 by the same rule.
    ''' </summary>
    Private Sub triangle44_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_5.MouseMoveEvent
        triangle44_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle44_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top -1 steps to 0, 1 and then 2 over three events, while X tracks the cursor
                    ' throughout.
                    formNewPos.Y = triangle44_5.Top + 1
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left 1 with the cursor at (5, 60) gives (2, 60).
                    formNewPos.X = triangle44_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle44_6 by the same rule.
    ''' </summary>
    Private Sub triangle44_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_6.MouseMoveEvent
        triangle44_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Checked on the piece's current Top, so moving the cursor does not leave this
                ' branch until the piece itself reaches Top 2.
                If triangle44_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_6.Top + 1
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle44_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Control.Refresh repaints synchronously, so a fast drag repaints the form
                    ' once per free-drag event.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle45_1 by the same rule.
    ''' </summary>
    Private Sub triangle45_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_1.MouseMoveEvent
        triangle45_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Worked case: Top 2 and Left 3 skip both edge branches, and the piece follows the
                ' cursor exactly.
                If triangle45_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_1.Top + 1
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With Left -1, this step gives 0, then 1 and then 2 over the next events.
                    formNewPos.X = triangle45_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle45_2 by the same rule.
    ''' </summary>
    Private Sub triangle45_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_2.MouseMoveEvent
        triangle45_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle45_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Cursor at (75, -10) with Top 0 gives (75, 1). The cursor's negative Y is not
                    ' used.
                    formNewPos.Y = triangle45_2.Top + 1
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle45_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The same formNewPos value is then copied into formPos, so both hold the
                    ' piece's new top-left.
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle45_3 by the same rule.
    ''' </summary>
    Private Sub triangle45_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_3.MouseMoveEvent
        triangle45_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Only pieces within one pixel of the top, or above it, take this branch.
                If triangle45_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_3.Top + 1
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The left-edge nudge adds exactly one regardless of how far left the cursor
                    ' has gone.
                    formNewPos.X = triangle45_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle45_4 by the same rule.
    ''' </summary>
    Private Sub triangle45_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_4.MouseMoveEvent
        triangle45_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top 1 and Left 1 together: this branch moves Y to 2, and the next event's Left
                ' branch moves X to 2.
                If triangle45_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_4.Top + 1
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Because X comes from Left plus one and not from the cursor, the piece holds
                    ' at the edge while the cursor moves freely to its left.
                    formNewPos.X = triangle45_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle45_5 by the same rule.
    ''' </summary>
    Private Sub triangle45_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_5.MouseMoveEvent
        triangle45_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle45_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 0 and cursor (48, 12) give (48, 1). One more event gives (cursor X, 2).
                    formNewPos.Y = triangle45_5.Top + 1
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle45_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only here does the form repaint; the edge branches only change Location.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle45_6 by the same rule.
    ''' </summary>
    Private Sub triangle45_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_6.MouseMoveEvent
        triangle45_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Tested before Left, so a piece in the top-left corner climbs down before it
                ' moves right.
                If triangle45_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_6.Top + 1
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left 0 and cursor (-20, 90) give (1, 90). The cursor's negative X is not
                    ' used.
                    formNewPos.X = triangle45_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle46_1 by the same rule.
    ''' </summary>
    Private Sub triangle46_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_1.MouseMoveEvent
        triangle46_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of -5 needs seven events (to -4, -3, -2, -1, 0, 1 and 2) before the piece
                ' follows the cursor's Y.
                If triangle46_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_1.Top + 1
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The new X never exceeds 2 in this branch, since Left is at most 1 before the
                    ' addition.
                    formNewPos.X = triangle46_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint comes after formPos and MouseCurrentPos are set, so both already
                    ' hold this move's points when the form is redrawn.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

#End Region

End Class
