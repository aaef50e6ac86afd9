' Lets the user drag each of nineteen picture controls around Panel1 with the left button, one
' MouseMove handler per control, all sharing the same three-branch body. Every handler first
' raises its control above its siblings, then acts only when the event reports a button value of 1
' and the form-wide _mouseDown flag is True. A control whose Top is at most 1 follows the pointer
' horizontally while creeping down one pixel per event. A control whose Left is at most 1 follows
' vertically while creeping right. Otherwise the control's top-left corner jumps to the pointer
' and the form repaints. All handlers write the same form fields MouseNewPos, formNewPos, formPos
' and MouseCurrentPos, so each move overwrites whatever the previous handler left there.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves triangle8_2 while the drag conditions hold. The new Location comes from the pointer
    ''' and, near an edge, from the control's own current Top or Left, so nothing from earlier
    ''' events is read except the control's position.
    ''' </summary>
    Private Sub triangle8_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_2.MouseMoveEvent
        ' BringToFront runs before the button test, so merely passing the pointer over the control
        ' raises it in the z-order even when nothing is being dragged.
        triangle8_2.BringToFront()
        ' Only a value of exactly 1 passes; any other button value leaves the control where it is.
        If e.button = 1 Then
            ' The button value alone is not enough: a move that reports button 1 while the
            ' form-level _mouseDown flag is False is ignored.
            If (_mouseDown = True) Then
                ' Near the top edge, which includes one pixel of slack: a piece
                ' whose Top is 1 or less counts as on the edge.
                If triangle8_2.Top <= 1 Then
                    ' MousePosition is in screen coordinates; converted to Panel1's, that value is
                    ' copied straight into the piece's Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Along the top edge, X follows the pointer, and Y ignores the pointer and
                    ' moves down one pixel from the piece's own Top.
                    formNewPos.X = MouseNewPos.X
                    ' Worked example: with the piece at (200, 0) and the pointer at (300, 0), the
                    ' piece goes to (300, 1). Each event adds one more pixel.
                    formNewPos.Y = triangle8_2.Top + 1

                    ' This branch does not call Me.Refresh, so the form is not repainted here as
                    ' it is in the free-drag branch.
                    triangle8_2.Location = formNewPos

                    ' formPos and MouseCurrentPos record the placement just applied and the
                    ' pointer that produced it, on fields every other handler also writes.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle8_2.Left <= 1 Then
                    ' The pointer is sampled again here rather than reused from another branch,
                    ' since only one branch runs per event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Along the left edge the roles swap: X moves one pixel right of the piece's
                    ' own Left, and Y follows the pointer.
                    formNewPos.X = triangle8_2.Left + 1
                    ' Worked example: with the piece at (1, 200) and the pointer at (0, 300), the
                    ' piece goes to (2, 300).
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Away from both edges there is no offset for where inside the control the
                    ' press landed, so the first free move snaps the control's top-left corner to
                    ' the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Both coordinates are overwritten, so the shared formNewPos carries nothing
                    ' over from whichever handler used it last.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and repaints it at once, so the redraw happens
                    ' within this event rather than on a later paint message.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle8_3 by the same rule. Leaving the top edge takes three events from Top 0: the
    ''' first sets Y to 1, the second still sees Top 1 and sets Y to 2, and only the third reaches
    ''' the Left test or the free branch.
    ''' </summary>
    Private Sub triangle8_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_3.MouseMoveEvent
        triangle8_3.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                ' Because the test uses the control's Top as left by the previous event, the
                ' pointer can already be far below the edge while the control is still held on it.
                If triangle8_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' Y continues from the piece's own Top.
                    formNewPos.Y = triangle8_3.Top + 1

                    triangle8_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle8_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' X continues from the piece's own Left.
                    formNewPos.X = triangle8_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repainting follows every free move, including moves where the control's
                    ' position did not change.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle8_4. A free move with the pointer above Panel1, say at Y = -20, sets Top to
    ''' -20; later events then step it back one pixel at a time, to -19, -18 and so on, while X
    ''' keeps tracking the pointer.
    ''' </summary>
    Private Sub triangle8_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_4.MouseMoveEvent
        triangle8_4.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                ' Negative Top values satisfy this test as well, so a control placed above the
                ' panel stays in this branch until Top reaches 2.
                If triangle8_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_4.Top + 1

                    triangle8_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle8_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle8_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle8_5. On the left edge with Left at -3 and the pointer at (50, 120), the
    ''' control goes to (-2, 120); X ignores the pointer's 50 until Left passes 1.
    ''' </summary>
    Private Sub triangle8_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_5.MouseMoveEvent
        triangle8_5.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle8_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_5.Top + 1

                    triangle8_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle8_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Left + 1 grows by exactly one per event whatever the pointer does, so even a
                    ' fast drag away from the left edge leaves the control close to it for several
                    ' events.
                    formNewPos.X = triangle8_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle8_6. The branch is chosen once at the start of the event, from Top first and
    ''' then Left, and the chosen branch alone writes all four shared fields.
    ''' </summary>
    Private Sub triangle8_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_6.MouseMoveEvent
        triangle8_6.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle8_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_6.Top + 1

                    triangle8_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle8_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle8_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle8_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the form; moves along either edge rely on the
                    ' Location change alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle9_1. A free move with the pointer at Y = 0 puts the control at Top 0, so the
    ''' next event switches to top-edge handling even if the pointer has moved well down.
    ''' </summary>
    Private Sub triangle9_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_1.MouseMoveEvent
        triangle9_1.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle9_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_1.Top + 1

                    triangle9_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle9_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' The X written here never depends on the pointer, so vertical pointer motion
                    ' is the only thing that shows on screen while the control sits at the left
                    ' edge.
                    formNewPos.X = triangle9_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle9_2. The handler declares no local variables, so every intermediate point it
    ''' computes lives in form fields shared with the other eighteen handlers.
    ''' </summary>
    Private Sub triangle9_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_2.MouseMoveEvent
        triangle9_2.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle9_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_2.Top + 1

                    triangle9_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle9_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' From Left 0 the control needs two more events, reaching Left 1 and then Left
                    ' 2, before the free branch can move it to the pointer's X.
                    formNewPos.X = triangle9_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle9_3 under the same conditions; with any button value other than 1, or with
    ''' _mouseDown False, only the BringToFront call has an effect.
    ''' </summary>
    Private Sub triangle9_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_3.MouseMoveEvent
        triangle9_3.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle9_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_3.Top + 1

                    triangle9_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle9_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle9_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' PointToClient subtracts Panel1's screen origin: with Panel1's client area at
                    ' screen (100, 80) and the pointer at (350, 230), MouseNewPos is (250, 150),
                    ' which then becomes the control's Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle9_4. In each edge branch the axis taken from the control moves by exactly one
    ''' pixel per event, while the other axis follows the pointer by any distance.
    ''' </summary>
    Private Sub triangle9_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_4.MouseMoveEvent
        triangle9_4.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle9_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' Starting from Top -1, this yields 0, then 1, then 2; the third result is the
                    ' first that fails the Top test on the following event.
                    formNewPos.Y = triangle9_4.Top + 1

                    triangle9_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle9_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle9_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle9_5. In the free branch the new Location depends only on the pointer, so a
    ''' pointer jump of 200 pixels within one event moves the control 200 pixels.
    ''' </summary>
    Private Sub triangle9_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_5.MouseMoveEvent
        triangle9_5.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle9_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_5.Top + 1

                    triangle9_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle9_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle9_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    ' There is no check that the position actually changed; the same Location is
                    ' assigned again when the pointer has not moved.
                    triangle9_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle9_6. A control at exactly (1, 1) counts as on both edges, but the top test
    ''' wins, giving X from the pointer and Y of 2.
    ''' </summary>
    Private Sub triangle9_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_6.MouseMoveEvent
        triangle9_6.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle9_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_6.Top + 1

                    triangle9_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle9_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' With Left at 1 and the pointer at (300, 90), this gives Left 2; the next
                    ' event then takes the free branch and jumps the control to the pointer.
                    formNewPos.X = triangle9_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle9_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle10_1. A free move with the pointer at Panel1's origin lands the control at (0,
    ''' 0), and the next event treats it as on the top edge rather than the left one.
    ''' </summary>
    Private Sub triangle10_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_1.MouseMoveEvent
        triangle10_1.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle10_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' The pointer's Y is still read into MouseNewPos and stored in
                    ' MouseCurrentPos, even though this branch does not use it for the placement.
                    formNewPos.Y = triangle10_1.Top + 1

                    triangle10_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle10_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle10_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle10_2. At (0, 0) with the pointer at (40, 60), the top branch runs and the
    ''' control moves to (40, 1), leaving the left edge at once even though Left was 0.
    ''' </summary>
    Private Sub triangle10_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_2.MouseMoveEvent
        triangle10_2.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle10_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_2.Top + 1

                    triangle10_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle10_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' The result depends on the control's current Left, not on formPos, so other
                    ' handlers having written formPos in between does not affect this step.
                    formNewPos.X = triangle10_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle10_3. In each branch formPos and MouseCurrentPos are assigned after Location,
    ''' so they hold the position just applied, not the one before it.
    ''' </summary>
    Private Sub triangle10_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_3.MouseMoveEvent
        triangle10_3.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle10_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_3.Top + 1

                    triangle10_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle10_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle10_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    ' The control's corner may land outside Panel1's visible area, since the
                    ' pointer's coordinates are used without any clamping.
                    triangle10_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle10_4. From Left 1 with the pointer at (300, 90), one event gives (2, 90), and
    ''' the next goes to the free branch and puts the control at the pointer's position.
    ''' </summary>
    Private Sub triangle10_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_4.MouseMoveEvent
        triangle10_4.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle10_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_4.Top + 1

                    triangle10_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle10_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' While the control is on the left edge, pointer motion to the left has no
                    ' effect on X; only the one-pixel step to the right applies.
                    formNewPos.X = triangle10_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle10_5. Because BringToFront runs on every move, the control the pointer passed
    ''' over most recently is drawn above the others.
    ''' </summary>
    Private Sub triangle10_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_5.MouseMoveEvent
        triangle10_5.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle10_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' The step is always downward, so the control cannot be dragged higher while
                    ' this branch applies, whatever the pointer's Y.
                    formNewPos.Y = triangle10_5.Top + 1

                    triangle10_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle10_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle10_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle10_6. With the pointer moving only horizontally at Y = 0, free moves keep Top
    ''' at 0, so the handler alternates between free moves and the top-edge branch.
    ''' </summary>
    Private Sub triangle10_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_6.MouseMoveEvent
        triangle10_6.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle10_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_6.Top + 1

                    triangle10_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle10_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle10_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle10_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    ' Location is written once with both coordinates, so the control is moved in
                    ' one step rather than by separate X and Y changes.
                    triangle10_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle11_1 by the same three-way rule. A control resting at Top 1 and Left 1 never
    ''' reaches the left-edge branch on its next event.
    ''' </summary>
    Private Sub triangle11_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_1.MouseMoveEvent
        triangle11_1.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                ' The edge tests compare the piece's Top and Left with Panel1's top and
                ' left edges, in the coordinates the piece's Top and Left are given in.
                If triangle11_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' With the control at Top 1 and the pointer at (80, 400), the result is (80,
                    ' 2), ignoring the pointer's 400 for this event.
                    formNewPos.Y = triangle11_1.Top + 1

                    triangle11_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle11_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle11_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle11_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle11_2, the last of the nineteen handlers. Its button and _mouseDown tests are
    ''' identical to the others, so every control obeys the same drag rules.
    ''' </summary>
    Private Sub triangle11_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_2.MouseMoveEvent
        triangle11_2.BringToFront()
        If e.button = 1 Then
            If (_mouseDown = True) Then
                If triangle11_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' Each event while on the top edge moves the control only one pixel down, so
                    ' several events pass before the pointer's Y takes over again.
                    formNewPos.Y = triangle11_2.Top + 1

                    triangle11_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Negative Left values also land here, and Left + 1 brings the control back
                    ' toward the panel one pixel per event.
                    formNewPos.X = triangle11_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle11_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle11_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repainting only after free moves keeps edge moves cheaper, at the cost of
                    ' the form not being refreshed while a control crawls along an edge.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
