' Lets the user drag each of nineteen triangle pieces around Panel1, with one MouseMoveEvent
' handler per piece and the same body in each. A handler first raises its piece, then goes on only
' when e.button is exactly 1 and the form's _mouseDown flag is set. It then reads the cursor in
' Panel1's client coordinates and moves the piece's top-left corner there. A piece whose Top or
' Left is 1 or less is stepped one pixel back inward on that axis instead of following the cursor.
' Every handler writes the same shared fields formNewPos, formPos and MouseCurrentPos, so after a
' drag they describe whichever piece moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drags triangle30_2 inside Panel1 while button value 1 is held and the drag flag is set. The
    ''' position comes from the live MousePosition, so the x and y carried in e are never read.
    ''' </summary>
    Private Sub triangle30_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_2.MouseMoveEvent
        ' This call comes before both guards, so passing the pointer over the piece with no button
        ' held still lifts it above the other pieces.
        triangle30_2.BringToFront()

        ' Only an exact 1 gets past this check. The values 0 and 2, or a combined value such as 3,
        ' all return before anything moves.
        If Not e.button = 1 Then
            Exit Sub
        End If

        ' The flag is a single form-wide field shared by every piece. It records that a press is
        ' in progress, but not which piece received it.
        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle30_2.Top <= 1 Then
            ' The top check runs before the left check, so in the top-left corner only Y is nudged
            ' while X still follows the cursor. The limit is one pixel past Panel1's top edge: this
            ' branch fires once the piece's Top is 1 or less.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            ' For example, a cursor at Panel1 client point (40, -3) gives X 40, while Y is set
            ' from Top on the next line and the -3 is dropped.
            formNewPos.X = MouseNewPos.X
            ' Y builds on the piece's own Top rather than on the cursor, so each move event at
            ' the edge pushes the piece one more pixel down: a Top of 0 becomes 1, then 2.
            formNewPos.Y = triangle30_2.Top + 1
            ' Location is measured in the control's parent, while the point here was converted
            ' into Panel1's client space.
            triangle30_2.Location = formNewPos
            ' This handler writes these two fields and never reads them. Because every handler
            ' writes them, they end up describing the piece that moved last.
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle30_2.Left <= 1 Then
            ' This branch is reached only when the top check failed. It mirrors that check on the
            ' other axis: Y follows the cursor and X steps one pixel right per event from the
            ' piece's own Left, so 0 becomes 1.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle30_2.Left + 1
            formNewPos.Y = MouseNewPos.Y
            ' Neither edge branch calls Refresh(), so only the free-move path forces an immediate
            ' repaint of the form.
            triangle30_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            ' Away from both edges, both coordinates are taken from MousePosition, read in Panel1,
            ' with no offset added.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle30_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            ' Refresh() here is the form's own: it invalidates the form and its children and
            ' repaints at once, so the area the piece left is redrawn before the next move is
            ' handled.
            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Matches the triangle30_2 handler step for step but is bound to triangle30_3. A change to the
    ''' edge rules has to be repeated in all nineteen handlers to keep the pieces behaving alike.
    ''' </summary>
    Private Sub triangle30_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_3.MouseMoveEvent
        triangle30_3.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle30_3.Top <= 1 Then
            ' The top test uses <=, so negative Tops count as well. A piece at Top -4 with the
            ' cursor at (50, -10) lands at (50, -3), and the cursor's Y plays no part.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle30_3.Top + 1
            triangle30_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle30_3.Left <= 1 Then
            ' Worked example: a piece at Left 0, Top 20 with the cursor at (-6, 35) fails the top
            ' test, since 20 > 1, and gets Location (1, 35).
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle30_3.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle30_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle30_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' The args type is the move-event class of the TransPicture ActiveX wrapper, and button is the
    ''' only member of it this handler reads.
    ''' </summary>
    Private Sub triangle30_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_4.MouseMoveEvent
        triangle30_4.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle30_4.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            ' Traced with the cursor held above Panel1: Top 1 becomes 2. The next event sees 2,
            ' takes the free-move branch and copies the negative cursor Y into Top. The event
            ' after that steps Top up by one again.
            formNewPos.Y = triangle30_4.Top + 1
            triangle30_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle30_4.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle30_4.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle30_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            ' A cursor at (120, 80) puts the piece's top-left corner at (120, 80), so the piece
            ' hangs down and to the right of the pointer rather than keeping the spot where it was
            ' grabbed.
            formNewPos.Y = MouseNewPos.Y

            triangle30_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle30_5, with the same guards and branches as its siblings.
    ''' </summary>
    Private Sub triangle30_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_5.MouseMoveEvent
        triangle30_5.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle30_5.Top <= 1 Then
            ' MousePosition is read when the handler runs, in screen coordinates, and
            ' PointToClient subtracts Panel1's screen origin. A pointer at screen (300, 200) over
            ' a panel whose client origin sits at screen (250, 150) yields (50, 50).
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle30_5.Top + 1
            ' formNewPos is a shared Point filled member by member. Each branch sets both X and Y
            ' before this assignment, so no coordinate from an earlier piece carries over.
            triangle30_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle30_5.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle30_5.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle30_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle30_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle30_6. Only the control it names differs from the other handlers.
    ''' </summary>
    Private Sub triangle30_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_6.MouseMoveEvent
        ' Raising the piece on every move event, not only on the press, keeps it above any piece
        ' it is dragged across.
        triangle30_6.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle30_6.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle30_6.Top + 1
            triangle30_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle30_6.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            ' The step is always +1, however far past the edge the piece is. A Left of -2 becomes
            ' -1 on this event, and 0 on the next if this branch is taken again.
            formNewPos.X = triangle30_6.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle30_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle30_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle31_1. The order of its checks decides which axis is held at the
    ''' edge.
    ''' </summary>
    Private Sub triangle31_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_1.MouseMoveEvent
        triangle31_1.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle31_1.Top <= 1 Then
            ' Each of the three branches calls PointToClient itself, so the cursor is read exactly
            ' once per event, whichever branch runs.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle31_1.Top + 1
            ' Here Location takes the cursor's X but the piece's own stepped Top, so the piece
            ' slides sideways along the top edge as the pointer moves left or right.
            triangle31_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle31_1.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle31_1.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle31_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle31_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle31_2.
    ''' </summary>
    Private Sub triangle31_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_2.MouseMoveEvent
        triangle31_2.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        ' When the flag is False, even a held button 1 moves nothing, although BringToFront has
        ' already raised the piece.
        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle31_2.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle31_2.Top + 1
            triangle31_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle31_2.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle31_2.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle31_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            ' In the free-move branch the result can be any point, negative ones included. A
            ' cursor at (-20, 60) with the piece at Left 30 sets Left to -20, and the next event
            ' then takes the left-edge branch.
            triangle31_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle31_3.
    ''' </summary>
    Private Sub triangle31_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_3.MouseMoveEvent
        triangle31_3.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle31_3.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            ' With Top exactly 1 the piece still lies inside Panel1, yet this branch fires and
            ' moves Top to 2.
            formNewPos.Y = triangle31_3.Top + 1
            triangle31_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle31_3.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle31_3.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle31_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle31_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            ' Repainting on each move event keeps the screen in step with the drag, at the cost of
            ' a full form redraw per event.
            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle31_4.
    ''' </summary>
    Private Sub triangle31_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_4.MouseMoveEvent
        triangle31_4.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle31_4.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle31_4.Top + 1
            triangle31_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle31_4.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            ' Because Y follows the cursor here, dragging straight down along the left edge slides
            ' the piece downward while X creeps right one pixel per event.
            formNewPos.X = triangle31_4.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle31_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle31_4.Location = formNewPos
            ' The piece's Location now equals the converted cursor point exactly, which is why
            ' formPos and MouseCurrentPos end up holding equal values after this branch.
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle31_5.
    ''' </summary>
    Private Sub triangle31_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_5.MouseMoveEvent
        triangle31_5.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle31_5.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            ' Top + 1 is worked out from the piece's current Top, read before Location is
            ' reassigned on the next line, so one event moves it by exactly one pixel.
            formNewPos.Y = triangle31_5.Top + 1
            triangle31_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle31_5.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle31_5.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle31_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle31_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            ' This call runs only after the move has been applied, so the repaint already shows
            ' the piece at its new Location.
            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle31_6.
    ''' </summary>
    Private Sub triangle31_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_6.MouseMoveEvent
        triangle31_6.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        ' The button check comes first, so a stale True in the flag alone cannot start a move
        ' without button value 1.
        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle31_6.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle31_6.Top + 1
            triangle31_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle31_6.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            ' A piece at Left 1 and Top 5 is not past the edge, but it still takes this branch: X
            ' becomes 2 and Y follows the cursor.
            formNewPos.X = triangle31_6.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle31_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle31_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle32_1.
    ''' </summary>
    Private Sub triangle32_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_1.MouseMoveEvent
        triangle32_1.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle32_1.Top <= 1 Then
            ' The cursor is converted even in this edge branch, because X still follows it while
            ' only Y is held.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle32_1.Top + 1
            triangle32_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle32_1.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle32_1.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle32_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            ' After this assignment the piece's top-left corner sits under the pointer, and the
            ' next event will test Top and Left from this new spot.
            triangle32_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle32_2.
    ''' </summary>
    Private Sub triangle32_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_2.MouseMoveEvent
        triangle32_2.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle32_2.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            ' Worked example: Top 0 and cursor (15, -8) give (15, 1). If the cursor then moves to
            ' (18, 4), the next event sees Top 1, so this branch fires again and gives (18, 2).
            formNewPos.Y = triangle32_2.Top + 1
            triangle32_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle32_2.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle32_2.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle32_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle32_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle32_3.
    ''' </summary>
    Private Sub triangle32_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_3.MouseMoveEvent
        triangle32_3.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle32_3.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle32_3.Top + 1
            triangle32_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle32_3.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            ' At the top-left corner this line is never reached, because the top test catches the
            ' piece first. A piece at (0, 0) becomes (cursor X, 1), not (1, cursor Y).
            formNewPos.X = triangle32_3.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle32_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle32_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle32_4.
    ''' </summary>
    Private Sub triangle32_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_4.MouseMoveEvent
        triangle32_4.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle32_4.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle32_4.Top + 1
            triangle32_4.Location = formNewPos
            ' Both edge branches store formNewPos and the cursor point just as the free-move
            ' branch does, so the shared fields are updated on every move event that passes the
            ' guards.
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle32_4.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle32_4.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle32_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle32_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle32_5.
    ''' </summary>
    Private Sub triangle32_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_5.MouseMoveEvent
        triangle32_5.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle32_5.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle32_5.Top + 1
            triangle32_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle32_5.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle32_5.Left + 1
            ' The cursor's Y is taken as it is here, so the piece can be carried above Panel1
            ' while held at the left edge. That is, until the next event sees Top <= 1 and
            ' switches to the top branch.
            formNewPos.Y = MouseNewPos.Y
            triangle32_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle32_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle32_6.
    ''' </summary>
    Private Sub triangle32_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_6.MouseMoveEvent
        triangle32_6.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle32_6.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            ' X is still read straight from the cursor here, so the piece keeps tracking the
            ' pointer horizontally even while its Top is being held at the edge.
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle32_6.Top + 1
            triangle32_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle32_6.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle32_6.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle32_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle32_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle33_1.
    ''' </summary>
    Private Sub triangle33_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_1.MouseMoveEvent
        triangle33_1.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle33_1.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            ' A Top of 1 moves to 2 here, and once Top exceeds 1 the piece is back under the
            ' free-move rule.
            formNewPos.Y = triangle33_1.Top + 1
            triangle33_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle33_1.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = triangle33_1.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle33_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle33_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            ' The form-level Refresh redraws every child control as well, not only this piece.
            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Drag handler for triangle33_2, the last in the set and identical in body to the others.
    ''' </summary>
    Private Sub triangle33_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_2.MouseMoveEvent
        triangle33_2.BringToFront()

        If Not e.button = 1 Then
            Exit Sub
        End If

        ' Reaching this point requires e.button = 1; passing this check as well lets the move
        ' proceed.
        If Not _mouseDown Then
            Exit Sub
        End If

        'top border
        If triangle33_2.Top <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = triangle33_2.Top + 1
            triangle33_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'left border
        ElseIf triangle33_2.Left <= 1 Then
            MouseNewPos = Panel1.PointToClient(MousePosition)
            ' A piece at Left -3, Top 40 with the cursor at (-9, 44) goes to (-2, 44). It needs
            ' several more events in this branch to climb back to Left 2.
            formNewPos.X = triangle33_2.Left + 1
            formNewPos.Y = MouseNewPos.Y
            triangle33_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            'else
        Else
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y

            triangle33_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos

            ' Only this branch repaints, so a drag that stays near the top or left edge triggers
            ' no forced redraw from this handler.
            Refresh()
        End If

    End Sub

End Class
