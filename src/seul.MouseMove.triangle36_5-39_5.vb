' Drags picture tiles around Panel1 with the left mouse button, with one MouseMoveEvent handler
' per tile and the same three-way rule in each. On every move the tile is raised. Then, while the
' left button is reported and the form's _mouseDown flag is set, the handler reads the cursor in
' Panel1 coordinates and puts the tile's top-left corner there. A tile whose Top or Left is at 1
' or less is instead nudged one pixel inward on that axis per event, with Top checked before Left.
' The handlers share the form fields MouseNewPos, formNewPos, formPos and MouseCurrentPos and
' write all four on each drag step, and only the free-move case repaints the form.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised by the tile's ActiveX wrapper each time the pointer moves over it. The event
    ''' arguments' own coordinates are not used; only the button code is read.
    ''' </summary>
    Private Sub triangle36_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_5.MouseMoveEvent
        ' Runs before any button test, so just passing the cursor over the tile lifts it above its
        ' sibling controls. During a drag, this keeps the moving tile drawn over the others it
        ' crosses.
        triangle36_5.BringToFront()

        ' Button 1 is the left button in the ActiveX mouse convention. The test is an equality, so
        ' a combined button state such as left plus right (3) leaves the tile where it is.
        If e.button = 1 Then
            ' Both conditions must hold: the button reported by this event and the form-wide
            ' _mouseDown flag. With the flag clear, the tile stays put even while the left button
            ' is held.
            If _mouseDown Then

                ' The top edge is tested first. A tile at the corner, with Top and Left both at 1
                ' or less, takes only this branch until Top reaches 2; only after that can the
                ' Left branch run.
                If triangle36_5.Top <= 1 Then
                    ' MousePosition is in screen coordinates, and PointToClient turns it into
                    ' Panel1's client coordinates. For example, with Panel1's client origin at
                    ' screen (200, 150) and the cursor at (320, 230), the result is (120, 80).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still follows the cursor freely, so along the top edge the tile can slide
                    ' sideways. It can even reach a negative Left if the cursor leaves the panel
                    ' on that side.
                    formNewPos.X = MouseNewPos.X
                    ' The tile is pushed one pixel down per move event instead of following the
                    ' cursor vertically. For example, with its Top at 0, two move events
                    ' here give 1 and 2, wherever the cursor is. Once Top passes the limit,
                    ' the next event falls through to the last branch and Y follows the cursor
                    ' again.
                    formNewPos.Y = triangle36_5.Top + 1
                    ' Location is relative to the tile's parent, so the panel coordinates computed
                    ' above line up with it only when the tile sits directly in Panel1.
                    triangle36_5.Location = formNewPos
                    ' Both fields are written on every drag step, and none of these handlers reads
                    ' them back. Any code that relies on them sees the last tile moved, whichever
                    ' it was.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_5.Left <= 1 Then
                    ' Reached only with Top at 2 or more, so here the vertical position comes from
                    ' the cursor and the horizontal one is pushed.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' One pixel per move event. For example, a Left of 0 becomes 1, then
                    ' 2, until Left passes the limit and the last branch takes over.
                    formNewPos.X = triangle36_5.Left + 1
                    ' Because Y comes from the cursor, it can drop back to 1 or less, and the next
                    ' event then goes to the top branch. For example, Left 0 with the cursor at y
                    ' 0 gives (1, 0); the following event sets Y to 1 and lets X follow the
                    ' cursor.
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    ' Free move: both edges are clear, so the tile's top-left corner goes straight
                    ' to the cursor, with no offset kept from where the tile was grabbed. A cursor
                    ' at (120, 80) puts Location at (120, 80), and the tile hangs from the
                    ' cursor's tip.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' formNewPos is one Point shared by every handler. Each branch sets both X and
                    ' Y before assigning it, so no value left by an earlier tile leaks into this
                    ' one.
                    triangle36_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the whole form and its child controls at once. Only this branch
                    ' forces the repaint; the two edge branches end without it.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same rules as the handler above, applied to triangle36_6; only the control it
    ''' reads and moves differs.
    ''' </summary>
    Private Sub triangle36_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_6.MouseMoveEvent
        triangle36_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                ' A Top of 1 or below, including negative values, counts as at the edge. From Top
                ' -3 it takes five move events (-2, -1, 0, 1, 2) before the tile leaves this
                ' branch.
                If triangle36_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_6.Top + 1
                    triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The push is a fixed one pixel per event and is not tied to cursor speed. A
                    ' slow or a fast drag leaves the edge at the same rate: as many events as it
                    ' takes for Left to exceed 1.
                    formNewPos.X = triangle36_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh acts on the whole form, not just triangle36_6, so every free-move
                    ' step redraws all controls on the form.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle36_5. An edge push here starts from
    ''' the tile's own Top or Left.
    ''' </summary>
    Private Sub triangle37_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_1.MouseMoveEvent
        triangle37_1.BringToFront()

        ' A move with no button, or with only the right button (2), skips everything after the
        ' BringToFront above.
        If e.button = 1 Then
            If _mouseDown Then

                ' Corner trace: Top 0, Left -4 and cursor x 30 give (30, 1). The next event gives
                ' (30, 2) if the cursor stays put. From then on Left is 30, so the Left branch is
                ' skipped and the tile moves freely; the old Left of -4 never mattered.
                If triangle37_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_1.Top + 1
                    triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Free-move placement reads nothing from the tile's old position; only the
                    ' cursor point decides where the tile lands.
                    triangle37_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub


    Private Sub triangle37_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_2.MouseMoveEvent
        triangle37_2.BringToFront()

        If e.button = 1 Then
            ' The flag lives on the form, so every tile shares it. While it is set, whichever tile
            ' receives move events with the left button is the one that moves.
            If _mouseDown Then

                If triangle37_2.Top <= 1 Then
                    ' The point used is where the cursor is when this line runs, not a position
                    ' carried by the event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_2.Top + 1
                    triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle37_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_3.MouseMoveEvent
        triangle37_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                ' At a Top of exactly 1, the tile still counts as at the edge and is moved to 2. A
                ' Top of 2 goes on to the Left test.
                If triangle37_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_3.Top + 1
                    triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A cursor at (1, 40) puts Left at 1 here. The next event then finds Left at 1
                    ' and pushes it to 2, while Y keeps coming from the cursor.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle37_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_4.MouseMoveEvent
        triangle37_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                ' The edge tests use the tile's Location before this event moves it. The branch
                ' chosen therefore depends on where the previous event left the tile, not on where
                ' the cursor is now.
                If triangle37_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_4.Top + 1
                    triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_4.Location = formNewPos

                    ' formPos ends up equal to the Location just set, in every branch.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle37_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_5.MouseMoveEvent
        triangle37_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle37_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The cursor's Y is ignored here. With the cursor above the panel at y -20 and
                    ' Top 0, the tile still goes to Top 1. Two events later, at Top 2, the free
                    ' branch puts it back at y -20, after which it climbs one pixel per event
                    ' again.
                    formNewPos.Y = triangle37_5.Top + 1
                    triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle37_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_6.MouseMoveEvent
        triangle37_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle37_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_6.Top + 1
                    triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos always gets the raw panel cursor point, even in the edge
                    ' branches, where the tile's Location does not match it.
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_1.MouseMoveEvent
        triangle38_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                ' Tile size plays no part: only the top-left corner is tested, so nothing stops
                ' the tile's bottom or right edge from leaving the panel.
                If triangle38_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_1.Top + 1
                    triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_2.MouseMoveEvent
        triangle38_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle38_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_2.Top + 1
                    triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The X rule mirrors the Top rule: cursor X is ignored. From Left -2, four
                    ' events give -1, 0, 1 and 2, while Y tracks the cursor.
                    formNewPos.X = triangle38_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_3.MouseMoveEvent
        ' Called with the button up as well, so hovering over several tiles in turn changes their
        ' stacking order.
        triangle38_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle38_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_3.Top + 1
                    triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_4.MouseMoveEvent
        triangle38_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle38_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_4.Top + 1
                    triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Setting Location moves the control in one step, so X and Y change together
                    ' rather than as two separate moves.
                    triangle38_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_5.MouseMoveEvent
        triangle38_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle38_5.Top <= 1 Then
                    ' MouseNewPos is overwritten on every path before it is used, so its previous
                    ' value never matters.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_5.Top + 1
                    triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_6.MouseMoveEvent
        triangle38_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle38_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_6.Top + 1
                    triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_6.Left <= 1 Then
                    ' Cursor X is still read here, but only its Y moves the tile. The X part is
                    ' stored into MouseCurrentPos below without affecting Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle39_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_1.MouseMoveEvent
        triangle39_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                ' For a tile parked at (0, 0), the first drag event sets Top to 1 and snaps Left
                ' to the cursor X, even if the cursor is far to the right.
                If triangle39_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_1.Top + 1
                    triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle36_5. An edge push continues from
    ''' this tile's own location.
    ''' </summary>
    Private Sub triangle39_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_2.MouseMoveEvent
        triangle39_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle39_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_2.Top + 1
                    triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    ' Free move is the only branch whose result depends on the cursor alone; the
                    ' other two also depend on the tile's stored Top or Left.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle39_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_3.MouseMoveEvent
        triangle39_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                ' Because the edge test runs before the move, a tile placed by the free branch at
                ' Top 0 stays at 0 until the next event, which raises it to 1.
                If triangle39_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_3.Top + 1
                    triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle39_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_4.MouseMoveEvent
        triangle39_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                If triangle39_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_4.Top + 1
                    triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint runs on every qualifying move event, so its cost is paid at the
                    ' event rate of the drag.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle39_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_5.MouseMoveEvent
        triangle39_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then

                ' Every tile uses the same threshold of 1. The value is written inline in each
                ' handler, so changing it means changing every one of them.
                If triangle39_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_5.Top + 1
                    triangle39_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is redrawn only after the shared position fields already hold this
                    ' tile's values.
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
