' Lets the user drag nineteen picture pieces, triangle30_3 through triangle33_3, around Panel1
' with the mouse, with one MouseMoveEvent handler per piece and every handler built from the same
' three-branch pattern. On every move event the piece is raised to the front. It is moved only
' when the event's button value is 1 and the form's shared _mouseDown flag is set. The cursor is
' read from MousePosition and converted to Panel1 client coordinates, and the piece's top-left
' corner is placed there. Near the top or left edge the piece is instead pushed inward one pixel
' per event. All handlers write the same form fields, formNewPos, formPos, MouseNewPos and
' MouseCurrentPos, so those fields describe whichever piece was placed most recently.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every mouse move over triangle30_3, whether a button is pressed or not, so the
    ''' BringToFront call also fires on a plain hover and lifts the piece above its neighbours.
    ''' </summary>
    Private Sub triangle30_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_3.MouseMoveEvent
        triangle30_3.BringToFront()
        ' Both gates must pass before anything moves: the event's button value must equal exactly
        ' 1, and _mouseDown must be True. Any other button value, for example 2 or 3, leaves the
        ' piece where it is.
        If e.button = 1 Then
            If _mouseDown Then

                ' The top check comes first. If the piece meets both edges at once, only Y is
                ' nudged on this event. The left nudge can happen only on a later event, once Top
                ' is past the threshold. This branch runs while the piece's Top
                ' is 1 or less.
                If triangle30_3.Top <= 1 Then
                    ' PointToClient turns the screen cursor position into Panel1 coordinates. With
                    ' Panel1's client origin at screen (100, 50) and the cursor at screen (330,
                    ' 50), MouseNewPos becomes (230, 0).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y builds on the piece's own Top, not on the cursor. With the piece
                    ' at (200, 0) and the cursor at (230, 0), the piece goes to (230, 1). The
                    ' next event in this branch gives (x, 2). So the piece moves down one pixel
                    ' per event until it clears the threshold, while X keeps following the cursor.
                    formNewPos.Y = triangle30_3.Top + 1
                    ' formNewPos is a shared field, but both its X and Y were assigned just above,
                    ' so nothing left over from another piece's drag leaks into this placement.
                    triangle30_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated in every branch, so they keep
                    ' matching the piece's latest placement and the cursor point it came from.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X builds on the piece's own Left. From (1, 200) with the cursor at
                    ' (0, 230), the piece goes to (2, 230). It steps one pixel right per event
                    ' while Y follows the cursor.
                    formNewPos.X = triangle30_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In the free-move branch the piece's top-left corner goes straight to the
                    ' cursor point, so the spot where the piece was grabbed is not kept. A piece
                    ' grabbed 20 pixels in from its left edge jumps so that its corner sits under
                    ' the cursor.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the whole form with Me.Refresh. The two edge
                    ' branches rely on the Location change alone.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag steps to triangle30_4 and writes the same shared position fields, so
    ''' after this runs those fields describe triangle30_4.
    ''' </summary>
    Private Sub triangle30_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_4.MouseMoveEvent
        triangle30_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of -3 becomes -2, -1, 0, 1 and then 2 over five events, and after that the
                ' left-edge or free-move branch takes over.
                If triangle30_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_4.Top + 1
                    triangle30_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With the piece at (0, 120) and the Panel1 cursor at (-10, 140), the result
                    ' is (1, 140). The cursor's X is ignored here, even when it lies left of the
                    ' panel.
                    formNewPos.X = triangle30_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh forces an immediate repaint of the form and its child controls, and
                    ' it runs on every free-move event while the drag continues.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For triangle30_5 the branches are tested in the order top edge, left edge, free move, and
    ''' exactly one of them runs for each event that passes both gates.
    ''' </summary>
    Private Sub triangle30_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_5.MouseMoveEvent
        triangle30_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle30_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still tracks the cursor in the top-edge branch, so the piece can slide
                    ' sideways along the top edge while it is pushed down.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_5.Top + 1
                    triangle30_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step is taken from the piece's own current Left and not from the shared
                    ' formPos, so it stays one pixel even if another piece was moved in between.
                    formNewPos.X = triangle30_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Once Top and Left are both 2 or more, the cursor point is used unchanged. A
                    ' cursor at (-15, 60) places the piece at Left -15, and the next event then
                    ' enters the left-edge branch.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The drag handler for triangle30_6 follows the same gate-then-three-branch pattern.
    ''' </summary>
    Private Sub triangle30_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_6.MouseMoveEvent
        triangle30_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' Top is read before anything is assigned in this event, so the branch is chosen
                ' by where the previous event left the piece, not by the new cursor point.
                If triangle30_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_6.Top + 1
                    triangle30_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle30_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub



    ''' <summary>
    ''' Drags triangle31_1 with the same rules, writing the shared fields that every other piece
    ''' handler also writes.
    ''' </summary>
    Private Sub triangle31_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_1.MouseMoveEvent
        triangle31_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test is <= 1, so a Top of 0 or 1 also counts as touching. A piece at Top 1
                ' moves to 2 and leaves this branch on the next event.
                If triangle31_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_1.Top + 1
                    triangle31_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' From Left 1, Top 50, with the Panel1 cursor at (5, 80), the piece goes to
                    ' (2, 80) even though the cursor is already inside. The next event then
                    ' follows the cursor freely.
                    formNewPos.X = triangle31_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle31_2, using the event's button value and the form-wide _mouseDown flag as its
    ''' gates.
    ''' </summary>
    Private Sub triangle31_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_2.MouseMoveEvent
        triangle31_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle31_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The vertical step ignores the cursor's Y completely. With the cursor far
                    ' below at (40, 300) and Top 0, the piece still moves only to (40, 1) on this
                    ' event.
                    formNewPos.Y = triangle31_2.Top + 1
                    triangle31_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle31_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MouseNewPos is overwritten first and then copied into formNewPos one
                    ' coordinate at a time before the Location is set.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle31_3. Raising the piece is the first step, so a dragged piece stays above any
    ''' piece it passes over.
    ''' </summary>
    Private Sub triangle31_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_3.MouseMoveEvent
        triangle31_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The edge check and the one-pixel push are recalculated on each event, so the
                ' piece can reach Top 2 only if at least one more move event arrives while both
                ' gates hold.
                If triangle31_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_3.Top + 1
                    triangle31_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle31_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Setting Location moves the piece in Panel1 coordinates, and that is why the
                    ' cursor was converted with Panel1.PointToClient rather than the form's.
                    triangle31_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle31_4 by the same three-branch rule.
    ''' </summary>
    Private Sub triangle31_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_4.MouseMoveEvent
        triangle31_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' If the piece sits at (0, 0), this branch wins over the left-edge branch, and the
                ' left push starts only once Top has reached 2.
                If triangle31_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_4.Top + 1
                    triangle31_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle31_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Because Location is given the cursor point itself, the piece's top-left
                    ' corner follows the pointer exactly, one event at a time.
                    triangle31_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle31_5 under the same gates and the same shared fields.
    ''' </summary>
    Private Sub triangle31_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_5.MouseMoveEvent
        triangle31_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle31_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_5.Top + 1
                    triangle31_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' From (-2, 30) with the cursor at (50, 90), the piece goes to (-1, 90), still
                    ' in this branch. It takes three more events to reach Left 2.
                    formNewPos.X = triangle31_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint runs after the Location change, so the form is redrawn with the
                    ' piece already in its new place.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle31_6 with the same steps.
    ''' </summary>
    Private Sub triangle31_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_6.MouseMoveEvent
        triangle31_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' Only the piece's Top decides this branch. A cursor above the panel, for example
                ' at Panel1 Y -40, does not by itself trigger the push.
                If triangle31_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_6.Top + 1
                    triangle31_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle31_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle31_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle31_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Here the piece can be placed outside Panel1's client area when the cursor
                    ' lies outside it, and the edge branches then bring it back on later events.
                    triangle31_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drags triangle32_1 with the shared drag fields and the same button and _mouseDown gates.
    ''' </summary>
    Private Sub triangle32_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_1.MouseMoveEvent
        triangle32_1.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then


                ' At Top 1 and Left 0 the piece goes to Top 2 on this event, keeps the cursor's X,
                ' and therefore may leave the left edge without any left push at all.
                If triangle32_1.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_1.Top + 1
                    triangle32_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle32_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left is bumped from its current value, so repeated events while it stays at
                    ' 1 or less add one pixel each: 0, then 1, then 2.
                    formNewPos.X = triangle32_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is repainted only after formPos and MouseCurrentPos have both been
                    ' updated for this event.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drags triangle32_2 by the same rule, and its code is a line-for-line counterpart of the
    ''' other piece handlers.
    ''' </summary>
    Private Sub triangle32_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_2.MouseMoveEvent
        triangle32_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle32_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 is computed from the value before this assignment, so from Top 0 the
                    ' piece goes to exactly 1 no matter how far the cursor moved.
                    formNewPos.Y = triangle32_2.Top + 1
                    triangle32_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle32_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle32_3, raising it on every move event before any gate is checked.
    ''' </summary>
    Private Sub triangle32_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_3.MouseMoveEvent
        triangle32_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle32_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_3.Top + 1
                    triangle32_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Top 10, Left 1 and the cursor at (200, 15), the piece goes to (2, 15)
                    ' and ignores the cursor's X of 200 for this one event.
                    formNewPos.X = triangle32_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle32_4 following the same three branches.
    ''' </summary>
    Private Sub triangle32_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_4.MouseMoveEvent
        triangle32_4.BringToFront()
        If e.button = 1 Then


            If _mouseDown Then
                ' The comparison uses the piece's own Top, so the branch taken can differ between
                ' pieces even when the cursor is at the same place.
                If triangle32_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_4.Top + 1
                    triangle32_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle32_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' With the Panel1 cursor at (75, 40) the piece is placed at Left 75, Top 40,
                    ' and its size plays no part.
                    triangle32_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle32_5 under the same gates.
    ''' </summary>
    Private Sub triangle32_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_5.MouseMoveEvent
        triangle32_5.BringToFront()
        If e.button = 1 Then

            ' When _mouseDown is False the handler still raises the piece but changes no field and
            ' does not repaint.
            If _mouseDown Then


                If triangle32_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_5.Top + 1
                    triangle32_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The result stays one pixel to the right of the old Left, so a piece at Left
                    ' 1 lands at 2, just past the threshold.
                    formNewPos.X = triangle32_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drags triangle32_6 with the same edge pushes and the same free-move placement.
    ''' </summary>
    Private Sub triangle32_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_6.MouseMoveEvent
        triangle32_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle32_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_6.Top + 1
                    triangle32_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle32_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle32_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Every qualifying event repeats the conversion from the live MousePosition,
                    ' so the placement never depends on the previous cursor point stored in
                    ' MouseCurrentPos.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle32_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drags triangle33_1 under the button-1 and _mouseDown gates, like every other handler here.
    ''' </summary>
    Private Sub triangle33_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_1.MouseMoveEvent
        triangle33_1.BringToFront()
        If e.button = 1 Then


            If _mouseDown Then


                If triangle33_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' From (300, -1) with the cursor at (310, -20), the piece goes to (310, 0).
                    ' Two more events bring it to Top 2.
                    formNewPos.Y = triangle33_1.Top + 1
                    triangle33_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle33_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drags triangle33_2 with the same shared fields and rules.
    ''' </summary>
    Private Sub triangle33_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_2.MouseMoveEvent
        triangle33_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                If triangle33_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_2.Top + 1
                    triangle33_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_2.Left <= 1 Then
                    ' The conversion happens in this branch too, because Y still comes from the
                    ' cursor even though X is pushed from the piece's Left.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle33_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drags triangle33_3 and ends the set of piece handlers, all built from the same three-branch
    ''' pattern.
    ''' </summary>
    Private Sub triangle33_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_3.MouseMoveEvent
        triangle33_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then


                ' Within one event at most one coordinate is pushed, Y before X, so a corner drop
                ' at (-1, -1) needs three top pushes before the first left push.
                If triangle33_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_3.Top + 1
                    triangle33_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle33_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint fires only for free movement. A drag that stays pinned at an
                    ' edge relies on the Location change alone to redraw.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
