' Lets the user drag triangle picture controls around Panel1 with the mouse, using one
' MouseMoveEvent handler per piece, all with the same steps. Each handler first raises its piece.
' It then acts only when the event reports button 1 and the form-level _mouseDown flag is set, and
' chooses among three moves in order: a piece at or above Top 1 is stepped down one pixel while X
' follows the cursor; a piece at or left of Left 1 is stepped right one pixel while Y follows the
' cursor; any other piece has its top-left corner placed on the cursor and the form is refreshed.
' The handlers share the form fields MouseNewPos, formNewPos, formPos and MouseCurrentPos,
' overwriting each one before it is read. _mouseDown is only read here, so other code must set it
' before any drag can move a piece.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse move over triangle58_6, whether or not a button is held; the piece moves
    ''' only when the event's button value and the form's _mouseDown flag agree.
    ''' </summary>
    Private Sub triangle58_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_6.MouseMoveEvent
        ' Raising the piece comes before any button test, so just passing the cursor over it lifts
        ' it above overlapping siblings in Panel1's z-order.
        triangle58_6.BringToFront()
        ' 1 is the left-button value in the VB6 mouse-event convention; a right or middle drag, or
        ' a combined value such as 3, leaves the piece where it is.
        If e.button = 1 Then
            ' This file only reads _mouseDown and never sets it, so nothing is dragged until other
            ' code of the form sets the flag.
            If _mouseDown Then


                ' Top is tested before Left, so a piece in the top-left corner is pushed down
                ' first while its X follows the cursor. From Top 0 with the cursor at (30, 40),
                ' the piece goes to (30, 1), then (30, 2), and on the third event the last branch
                ' puts it at (30, 40).
                If triangle58_6.Top <= 1 Then
                    ' Read fresh from Control.MousePosition on each event, which reports the
                    ' cursor in screen coordinates, rather than taken from the event arguments,
                    ' and converted to Panel1's coordinates, those of the piece's Location.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' Y is stepped from the piece's own Top, not from the cursor. If
                    ' the piece is at (120, 0), the next location is (cursor X, 1), then (cursor X,
                    ' 2), one pixel per move event while the test holds.
                    formNewPos.Y = triangle58_6.Top + 1
                    ' formNewPos is shared by every handler, but both of its coordinates have just
                    ' been set, so nothing from another piece's drag carries over.
                    triangle58_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated after the move in every branch, so
                    ' once this file has moved a piece they hold that piece's location and the
                    ' cursor point last read.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    ' If the piece is at (0, 80), the next location is (1, cursor Y), then (2,
                    ' cursor Y), one pixel per move event.
                    formNewPos.X = triangle58_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints. Refresh invalidates the form and its children and
                    ' paints them at once, while the one-pixel edge steps wait for the normal
                    ' paint cycle.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Applies the same steps as the triangle58_6 handler to triangle59_1. Only the control name
    ''' differs, so any change to the drag rules has to be repeated in each handler.
    ''' </summary>
    Private Sub triangle59_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_1.MouseMoveEvent
        triangle59_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' A Top of 0, 1 or any negative number takes this branch. From Top -3 the piece
                ' needs five move events to reach Top 2 and leave it.
                If triangle59_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' The new Y comes from the piece's current Top, so how far it moves depends on
                    ' how many move events arrive, not on how far the cursor travels.
                    formNewPos.Y = triangle59_1.Top + 1
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle59_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MousePosition is read when the handler runs, so the piece lands on the
                    ' cursor's current point even if the event was raised for an earlier one.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh redraws the whole form and its child controls synchronously,
                    ' covering both the area the piece left and the place where it now sits.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle59_2, with the same tests and arithmetic as the triangle58_6
    ''' handler.
    ''' </summary>
    Private Sub triangle59_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_2.MouseMoveEvent
        triangle59_2.BringToFront()
        If e.button = 1 Then
            ' Both conditions must hold. If _mouseDown stays set after the button is released,
            ' nothing moves, because the event then no longer reports button 1.
            If _mouseDown Then


                If triangle59_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' Y only grows by 1 here while X jumps to the cursor, so at the top edge the
                    ' piece slides sideways at full cursor speed.
                    formNewPos.Y = triangle59_2.Top + 1
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    ' X is stepped from the piece's own Left, so at the left edge horizontal
                    ' cursor movement is ignored until Left passes 1.
                    formNewPos.X = triangle59_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Skipping this call in the edge branches leaves those small steps to be
                    ' painted whenever the form next repaints on its own.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle58_6_MouseMoveEvent. Edge steps continue from the piece's own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle59_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_3.MouseMoveEvent
        triangle59_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' The edge tests look at the piece's Location inside Panel1, not at the cursor, so
                ' a cursor far from the edge still gets the one-pixel step while the piece sits
                ' there.
                If triangle59_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_3.Top + 1
                    triangle59_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle59_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Here the piece lands exactly on the cursor, so a cursor at (0, 50) puts it
                    ' at Left 0 and the next event switches to the left-edge step.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles moves over triangle59_4 with the same ordered choice: top edge, then left edge, then
    ''' free follow.
    ''' </summary>
    Private Sub triangle59_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_4.MouseMoveEvent
        triangle59_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle59_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_4.Top + 1
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos receives the Panel1-relative point, not a screen point,
                    ' because the conversion was made when the cursor was read.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle59_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' PointToClient subtracts Panel1's screen origin, so a cursor 10 pixels right
                    ' of and 20 below the panel's client corner gives (10, 20) whatever the form's
                    ' position.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle59_5. The shared MouseNewPos and formNewPos are fully rewritten
    ''' before use, so running after another piece's handler leaves no trace of that piece.
    ''' </summary>
    Private Sub triangle59_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_5.MouseMoveEvent
        triangle59_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle59_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' With Top at 1 the result is 2, which fails the Top test on the next event,
                    ' so the top-edge branch hands over after the step from 1.
                    formNewPos.Y = triangle59_5.Top + 1
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle59_5.Left + 1
                    ' Y follows the cursor here, so the piece can still slide along the left edge
                    ' while X is stepped.
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle58_6_MouseMoveEvent. Edge steps continue from the piece's own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle59_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_6.MouseMoveEvent
        triangle59_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' A Top of exactly 1 still takes this branch, because the test is less than or
                ' equal.
                If triangle59_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_6.Top + 1
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle59_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Cursor coordinates are used as they come, with no snapping to a grid, so a
                    ' piece can be left at any pixel position.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle60_1, with the same three branches and the same reliance on
    ''' _mouseDown being set elsewhere.
    ''' </summary>
    Private Sub triangle60_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_1.MouseMoveEvent
        triangle60_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle60_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' Location is assigned before formPos and MouseCurrentPos, so those two fields
                    ' show the position only after it has taken effect on the control.
                    formNewPos.Y = triangle60_1.Top + 1
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle60_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' No bound is applied at the right or bottom, so a cursor past Panel1's far
                    ' edges places the piece partly or wholly outside the panel's client area.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle60_2. Top is checked before Left, as in the other handlers.
    ''' </summary>
    Private Sub triangle60_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_2.MouseMoveEvent
        triangle60_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The branches test Top and Left as they stand before this event's move, and only
                ' one branch runs per event.
                If triangle60_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_2.Top + 1
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle60_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repainting is tied to free movement only, so its cost is paid once per move
                    ' event while the piece follows the cursor.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle58_6_MouseMoveEvent. Edge steps continue from the piece's own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle60_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_3.MouseMoveEvent
        triangle60_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' From Top 1 and Left 0 only Y is stepped, giving Top 2, and the next event then
                ' takes the left-edge branch because Top no longer qualifies.
                If triangle60_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_3.Top + 1
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle60_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' A fresh cursor read in each branch keeps the three paths independent, so
                    ' reordering the branches does not change which point any of them uses.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle60_4, sharing the same form-level position fields as every other
    ''' piece.
    ''' </summary>
    Private Sub triangle60_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_4.MouseMoveEvent
        triangle60_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle60_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_4.Top + 1
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    ' With Left at 1 the result is 2, so the left-edge branch runs at most twice
                    ' from Left 0 before free following takes over.
                    formNewPos.X = triangle60_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is called on the form, not on the piece or on Panel1, so every
                    ' control on the form is redrawn.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle60_5, acting only while button 1 is reported and _mouseDown is set.
    ''' </summary>
    Private Sub triangle60_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_5.MouseMoveEvent
        triangle60_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle60_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' The step uses Top + 1 rather than the cursor's Y, so a cursor held above the
                    ' panel still brings the piece down one pixel per move.
                    formNewPos.Y = triangle60_5.Top + 1
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle60_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Points are in Panel1's client coordinates, matching Location because the
                    ' pieces are placed relative to that panel.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle58_6_MouseMoveEvent. Edge steps continue from the piece's own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle60_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_6.MouseMoveEvent
        triangle60_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' The corner case is settled by order: a piece at (0, 0) always takes this branch,
                ' not the Left one, until its Top exceeds 1.
                If triangle60_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_6.Top + 1
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle60_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' If the cursor is left of Panel1, X turns negative here, and on the next
                    ' event the left-edge branch starts stepping it back one pixel at a time.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle61_1. Its only state besides the control itself is the shared
    ''' form-level fields.
    ''' </summary>
    Private Sub triangle61_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_1.MouseMoveEvent
        triangle61_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' The test reads triangle61_1's own Top, so another piece sitting at the edge has
                ' no effect on this one.
                If triangle61_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_1.Top + 1
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle61_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The cursor point becomes the piece's top-left corner, so the piece hangs
                    ' below and to the right of the pointer.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle61_2, following the same button, flag and edge rules as its
    ''' siblings.
    ''' </summary>
    Private Sub triangle61_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_2.MouseMoveEvent
        triangle61_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle61_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_2.Top + 1
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    ' From Left -2 the piece reaches Left 2 after four move events, with Y
                    ' following the cursor on each.
                    formNewPos.X = triangle61_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Without this repaint, quick drags could leave traces of the piece's old
                    ' position until the form paints again.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle58_6_MouseMoveEvent. Edge steps continue from the piece's own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle61_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_3.MouseMoveEvent
        triangle61_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' The same edge test and step as the other handlers apply here to triangle61_3.
                If triangle61_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_3.Top + 1
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle61_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Each free-follow move discards the previous location completely, since
                    ' formNewPos takes both coordinates from the cursor.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle61_4, raising the piece on every move event before any test.
    ''' </summary>
    Private Sub triangle61_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_4.MouseMoveEvent
        triangle61_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle61_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' X comes from the cursor even in the corner, so the piece can move right
                    ' along the top edge during its downward step.
                    formNewPos.Y = triangle61_4.Top + 1
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle61_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh blocks until the form and its children have repainted, so handling
                    ' of the next move waits for the redraw.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle61_5, with the same three ordered branches as the triangle58_6
    ''' handler.
    ''' </summary>
    Private Sub triangle61_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_5.MouseMoveEvent
        triangle61_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' Being at the edge is judged by the piece's Top alone, not by whether its image
                ' is visible.
                If triangle61_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_5.Top + 1
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle61_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reading the cursor again instead of using the event arguments keeps every
                    ' handler on one coordinate source, Panel1's client space.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle58_6_MouseMoveEvent. Edge steps continue from the piece's own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle61_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_6.MouseMoveEvent
        triangle61_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' The top edge wins over the left edge here too, so a piece at (1, 1) becomes
                ' (cursor X, 2) on its next move.
                If triangle61_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_6.Top + 1
                    triangle61_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = triangle61_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' After this move, Top and Left equal the cursor's Panel1 coordinates, which
                    ' decides which branch the next event takes.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in each handler, only a free-follow move ends with a full form repaint.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub
End Class
