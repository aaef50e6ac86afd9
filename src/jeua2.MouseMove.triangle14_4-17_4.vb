' Drags picture pieces around Panel1 with the mouse, with one move handler per piece and the same
' body in each. Each handler first raises its piece in the z-order, then acts only when the
' event's button value is 1 and the form's _mouseDown flag is already True, so that flag has to be
' set before any move can drag a piece. The cursor's screen position is converted to Panel1 client
' coordinates and becomes the piece's new Location. A piece whose Top or Left is 1 or less is
' instead pushed one pixel inward on that axis per event. All handlers share the formNewPos,
' formPos, MouseNewPos and MouseCurrentPos fields, so those fields hold the values of whichever
' piece moved last.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every move event the triangle14_4 control raises. The sender argument is never read,
    ''' and the piece is reached through its own field. Each handler below repeats this body with
    ''' its own piece, so any change to the drag rules has to be made in each of them.
    ''' </summary>
    Private Sub triangle14_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_4.MouseMoveEvent
        ' The raise happens before the button and flag tests. Merely passing the pointer over the
        ' piece with no button held still puts it above its sibling controls.
        Me.triangle14_4.BringToFront()
        ' Only the button value is taken from the event arguments. The position used for placement
        ' is read separately from MousePosition below, so the event's own coordinates play no
        ' part.
        If e.button = 1 Then
            ' _mouseDown is a form-level flag read by every piece's handler. While it is False, a
            ' move reporting button 1 changes nothing beyond the raise above.
            If Me._mouseDown Then
                ' The top edge is tested before the left edge, so at a corner only the downward
                ' nudge applies and X still follows the pointer. The test compares the piece's Top,
                ' which is relative to Panel1, with Panel1's top edge plus one. Example: any piece
                ' whose Top is 1 or less takes this branch.
                If Me.triangle14_4.Top <= 1 Then
                    ' MousePosition gives the cursor in screen coordinates at the moment the
                    ' handler runs, and PointToClient turns it into Panel1's client space.
                    ' Example: with Panel1's client origin at screen (300, 200), a cursor at (420,
                    ' 205) becomes (120, 5).
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows by one from this piece's own Top, not from the pointer.
                    ' Example: the piece at (40, 0) and pointer at (250, 0)
                    ' give a new location of (250, 1). Each move event while the piece stays at
                    ' the edge adds another pixel.
                    formNewPos.Y = Me.triangle14_4.Top + 1
                    ' Location is measured in the client space of the piece's parent. The Panel1
                    ' point therefore puts the piece's corner under the pointer only when Panel1
                    ' is that parent.
                    Me.triangle14_4.Location = formNewPos
                    ' formPos, MouseNewPos and MouseCurrentPos are form fields written by every
                    ' piece's handler. After this step they describe triangle14_4 until some other
                    ' piece is dragged.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This test is reached only when Top is 2 or more, so the left nudge never
                    ' runs on the same event as the top nudge.
                    If Me.triangle14_4.Left <= 1 Then
                        ' Each branch takes its own PointToClient reading, so one cursor reading
                        ' is used per event whichever branch runs.
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        ' This mirrors the top-edge case. X grows by one from this piece's
                        ' own Left while Y follows the pointer. Example: the piece at (1, 40)
                        ' and pointer at (0, 250) give (2, 250).
                        formNewPos.X = Me.triangle14_4.Left + 1
                        ' Y is the pointer's Panel1 Y with no check, so it can be 1 or less. In
                        ' that case the next event takes the top branch instead of this one.
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle14_4.Location = formNewPos
                        formPos = formNewPos
                        ' Neither edge branch calls Refresh, so no whole-form repaint is forced
                        ' while a piece is being pushed off a bound.
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' This is the free-drag case: the piece's Top and Left were both 2 or more
                        ' when this event arrived.
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        ' The pointer's coordinates from MousePosition, converted to Panel1's, are
                        ' assigned directly as the piece's Location. No offset between the grab point and
                        ' the piece's corner is kept.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle14_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh invalidates the form and all its child controls and repaints
                        ' them before returning. The new position is therefore drawn before this
                        ' handler ends.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle14_4 handler, with every read and write aimed at
    ''' triangle14_5.
    ''' </summary>
    Private Sub triangle14_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_5.MouseMoveEvent
        Me.triangle14_5.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle14_5.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Trace of leaving the top bound: from Top 50, a free move to Panel1 point
                    ' (120, -30) places the piece at Y -30. The next event sees Top -30 and writes
                    ' -29, then -28, one pixel per event, until Top reaches 2 and the pointer
                    ' takes over Y again.
                    formNewPos.Y = Me.triangle14_5.Top + 1
                    Me.triangle14_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle14_5.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle14_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle14_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' formNewPos is a shared field whose X and Y are set one at a time. Every
                        ' branch writes both before assigning Location, so no coordinate left by
                        ' another piece's handler reaches this piece.
                        Me.triangle14_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle14_6.
    ''' </summary>
    Private Sub triangle14_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_6.MouseMoveEvent
        Me.triangle14_6.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle14_6.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle14_6.Top + 1
                    Me.triangle14_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle14_6.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        ' Left can start far below zero, for example -40 after a free move to
                        ' pointer X -40. This branch then yields -39, -38 and so on, one per
                        ' event, while Y follows the pointer, until Left reaches 2.
                        formNewPos.X = Me.triangle14_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle14_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' The pointer point becomes the piece's corner. Grabbing the piece near
                        ' its middle therefore makes it jump on the first free move, so that its
                        ' top-left corner sits under the pointer.
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle14_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle15_1.
    ''' </summary>
    Private Sub triangle15_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_1.MouseMoveEvent
        Me.triangle15_1.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                ' The bound is inclusive: Top 1, 0 or any negative value nudges, while Top 2 lets
                ' the pointer set Y directly.
                If Me.triangle15_1.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle15_1.Top + 1
                    Me.triangle15_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Corner trace with the pointer held at Panel1 (-20, 5): a piece at (-10, 0)
                    ' goes to (-20, 1) through the top branch, then to (-20, 2). Only on the next
                    ' event, with Top 2 and Left still -20, does this branch start raising X.
                    If Me.triangle15_1.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle15_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle15_2.
    ''' </summary>
    Private Sub triangle15_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_2.MouseMoveEvent
        Me.triangle15_2.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle15_2.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' From Top 0, two events are enough to leave this branch: 0 becomes 1, then 1
                    ' becomes 2. The third event is placed by the free branch if Left is above 1.
                    formNewPos.Y = Me.triangle15_2.Top + 1
                    Me.triangle15_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle15_2.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle15_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Only the free branch forces a repaint. While the pointer keeps the piece
                        ' inside the bounds, every move event triggers a full form repaint.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as the triangle14_4 handler, applied to triangle15_3. Edge nudges continue
    ''' from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle15_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_3.MouseMoveEvent
        Me.triangle15_3.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                ' Top is read from the piece before anything moves on this event. The branch is
                ' therefore chosen by where the previous event left the piece, not by where the
                ' pointer is now.
                If Me.triangle15_3.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle15_3.Top + 1
                    Me.triangle15_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle15_3.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle15_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' A free move can itself place the piece at 1 or less on either axis when
                        ' the pointer is at or past Panel1's top or left side. The edge branches
                        ' take over on the following event.
                        Me.triangle15_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle15_4.
    ''' </summary>
    Private Sub triangle15_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_4.MouseMoveEvent
        Me.triangle15_4.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle15_4.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' X is the pointer's X with no check, so a pointer past Panel1's left side can
                    ' leave Left negative. That is corrected only after Top has climbed above 1.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle15_4.Top + 1
                    Me.triangle15_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle15_4.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle15_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        ' Only the top and left bounds are tested. Pointer coordinates beyond
                        ' Panel1's right or bottom side are applied as they stand, so the piece
                        ' can be placed past those sides.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle15_5.
    ''' </summary>
    Private Sub triangle15_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_5.MouseMoveEvent
        Me.triangle15_5.BringToFront()
        ' The button test comes before the flag test. If _mouseDown is still True after button 1
        ' is released, later moves that report another button value do not move the piece.
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle15_5.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle15_5.Top + 1
                    Me.triangle15_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle15_5.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        ' Left is read from the piece itself, not from formPos. The step therefore
                        ' continues from this piece's own position even when another piece's
                        ' handler has rewritten formPos in between.
                        formNewPos.X = Me.triangle15_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle15_6.
    ''' </summary>
    Private Sub triangle15_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_6.MouseMoveEvent
        Me.triangle15_6.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle15_6.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle15_6.Top + 1
                    Me.triangle15_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseNewPos keeps the full Panel1 point even in the edge branches, where
                    ' only one of its coordinates reaches the piece. MouseCurrentPos then receives
                    ' that full point.
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle15_6.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle15_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle15_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle16_1.
    ''' </summary>
    Private Sub triangle16_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_1.MouseMoveEvent
        Me.triangle16_1.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                ' Both edge tests compare against 1 rather than 0. A piece resting exactly at Top
                ' 1 or Left 1 is still pushed to 2 before the pointer controls that axis again.
                If Me.triangle16_1.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle16_1.Top + 1
                    Me.triangle16_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle16_1.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle16_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle16_2.
    ''' </summary>
    Private Sub triangle16_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_2.MouseMoveEvent
        Me.triangle16_2.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle16_2.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle16_2.Top + 1
                    Me.triangle16_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle16_2.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle16_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Example of a plain free move: with the piece at (80, 60) and the pointer
                        ' at Panel1 (95, 70), the piece goes to (95, 70), so its corner lands on
                        ' the pointer.
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as the triangle14_4 handler, applied to triangle16_3. Edge nudges continue
    ''' from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle16_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_3.MouseMoveEvent
        Me.triangle16_3.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle16_3.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle16_3.Top + 1
                    Me.triangle16_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle16_3.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        ' Example: a piece at (0, 90) with the pointer at Panel1 (30, 95) goes to
                        ' (1, 95). On the next event Left 1 still nudges, to 2. Only the event
                        ' after that lets X follow the pointer.
                        formNewPos.X = Me.triangle16_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle16_4.
    ''' </summary>
    Private Sub triangle16_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_4.MouseMoveEvent
        Me.triangle16_4.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle16_4.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The added pixel is relative to the piece's current Top, so a pointer far
                    ' above the panel does not speed up the return. The step stays one pixel per
                    ' event whatever the distance.
                    formNewPos.Y = Me.triangle16_4.Top + 1
                    Me.triangle16_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle16_4.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle16_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle16_5.
    ''' </summary>
    Private Sub triangle16_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_5.MouseMoveEvent
        Me.triangle16_5.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle16_5.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle16_5.Top + 1
                    Me.triangle16_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle16_5.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle16_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_5.Location = formNewPos
                        ' formPos receives the same point that was just written to Location. After
                        ' a free move it equals the piece's new corner in Panel1 coordinates.
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle16_6.
    ''' </summary>
    Private Sub triangle16_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_6.MouseMoveEvent
        ' BringToFront runs on every move event, not once per drag, so it repeats for as long as
        ' the pointer moves over this piece.
        Me.triangle16_6.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle16_6.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle16_6.Top + 1
                    Me.triangle16_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle16_6.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle16_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle16_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle17_1.
    ''' </summary>
    Private Sub triangle17_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_1.MouseMoveEvent
        Me.triangle17_1.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle17_1.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle17_1.Top + 1
                    Me.triangle17_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle17_1.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        ' The one-pixel step is fixed. A piece at Left -100 needs 102 move events
                        ' in this branch to reach Left 2.
                        formNewPos.X = Me.triangle17_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle17_2.
    ''' </summary>
    Private Sub triangle17_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_2.MouseMoveEvent
        Me.triangle17_2.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle17_2.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With the pointer held above the panel, X tracks the pointer on each event
                    ' while Y climbs by one. The piece therefore slides sideways as it drops back
                    ' in.
                    formNewPos.Y = Me.triangle17_2.Top + 1
                    Me.triangle17_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle17_2.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle17_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as the triangle14_4 handler, applied to triangle17_3. Edge nudges continue
    ''' from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle17_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_3.MouseMoveEvent
        Me.triangle17_3.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown Then
                ' The checks use only the piece's Top and Left. The pointer's Panel1 X or Y being
                ' inside the panel does not end the nudge early.
                If Me.triangle17_3.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle17_3.Top + 1
                    Me.triangle17_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle17_3.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle17_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, applied to triangle17_4.
    ''' </summary>
    Private Sub triangle17_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_4.MouseMoveEvent
        Me.triangle17_4.BringToFront()
        ' The button value is compared for equality with 1, so a move event reporting any other
        ' value skips the whole body.
        If e.button = 1 Then
            If Me._mouseDown Then
                If Me.triangle17_4.Top <= 1 Then
                    MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle17_4.Top + 1
                    Me.triangle17_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If Me.triangle17_4.Left <= 1 Then
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = Me.triangle17_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle17_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The repaint follows the Location change, so the piece is drawn at its
                        ' new corner within this same event.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

End Class
