' Lets the user drag triangle pieces around Panel1 with the left mouse button, using one MouseMove
' handler per piece, nineteen in all, each with the same body. Every move event first raises its
' piece to the front. Then, only while the event reports button value 1 and the form's _mouseDown
' flag is True, the pointer is converted from screen to Panel1 coordinates and the piece's
' top-left corner is placed there. When the piece's Top is at most 1, or otherwise its Left is at
' most 1, that coordinate instead steps one pixel inward from its current value while the other
' coordinate follows the pointer. All handlers share MouseNewPos and formNewPos as scratch points
' and record each placement in formPos and MouseCurrentPos.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles move events for triangle42_6. The handlers below repeat this body for their own
    ''' pieces, so any change to the drag rules has to be made in each of them. Nothing is returned;
    ''' the result is the piece's new Location plus the values recorded in formPos and
    ''' MouseCurrentPos.
    ''' </summary>
    Private Sub triangle42_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_6.MouseMoveEvent
        ' This runs before any button test, so just passing the pointer over the piece, with no
        ' button held, lifts it above its sibling controls.
        triangle42_6.BringToFront()
        ' This is an exact comparison, so a move event reporting any other button value leaves the
        ' piece where it is, although it has already been raised.
        If e.button = 1 Then
            ' Both conditions must hold. These handlers only read the flag, so if it is False the
            ' piece is raised but not moved, even with the button down.
            If _mouseDown = True Then
                ' The top edge is tested before the left, so in the corner only Y is nudged while
                ' X follows the pointer. The piece's Top is compared with Panel1's top edge, 0,
                ' in the coordinates the Top is given in.
                If triangle42_6.Top <= 1 Then
                    ' MousePosition is the pointer in screen coordinates, converted to Panel1's. It is
                    ' read once here, so the stored pointer and the new X agree.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows from the piece's own Top, not from the pointer. With the piece at
                    ' (200, 0) and the pointer at (250, 0), the piece goes to (250, 1). Each
                    ' further move event while the test holds adds another pixel.
                    formNewPos.Y = triangle42_6.Top + 1
                    ' Point is a structure, so Location receives a copy of formNewPos. Later
                    ' writes to the shared formNewPos by any handler do not move this piece.
                    triangle42_6.Location = formNewPos
                    ' In every branch, formPos and MouseCurrentPos are written after Location. At
                    ' the end of each event they hold the placed corner and the pointer that
                    ' produced it, and in the edge branches the two can differ in one coordinate.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top case. With the piece at (1, 80) and the pointer at
                    ' (0, 120), the piece goes to (2, 120), and each later event adds one to X.
                    formNewPos.X = triangle42_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In this free case nothing clamps the position, and the right and bottom
                    ' edges are not tested, so the piece can follow the pointer past them. The
                    ' top-left corner goes to the pointer itself, not to the point that was
                    ' grabbed. A piece at (100, 100) grabbed 10 pixels in from each side, with the
                    ' pointer at (110, 110), jumps to (110, 110) on the first move.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh asks the whole form to repaint, and only this branch calls it; the
                    ' two edge branches rely on the Location change alone.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle42_6, applied to triangle43_1. An
    ''' edge nudge continues from its own Top or Left.
    ''' </summary>
    Private Sub triangle43_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_1.MouseMoveEvent
        triangle43_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top at most 1 includes negative values. If the pointer went above Panel1,
                ' PointToClient gives a negative Y and the free branch puts the piece at, say, Top
                ' -10. From then on this test holds, so Top climbs -9, -8 and so on, one pixel per
                ' event, until it reaches 2.
                If triangle43_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_1.Top + 1
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle43_2. Because the threshold is 1, a piece whose Top is exactly 1
    ''' still takes one step, to 2, and the free case applies again on the next event.
    ''' </summary>
    Private Sub triangle43_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_2.MouseMoveEvent
        triangle43_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle43_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With the pointer held at Y 0 the piece cycles: the free branch puts Top at
                    ' 0, this line then gives 1, then 2, and the free branch returns it to 0, so
                    ' it never settles.
                    formNewPos.Y = triangle43_2.Top + 1
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle43_3. A single set of position fields serves every piece, so the
    ''' handler that ran last decides what formPos and MouseCurrentPos hold.
    ''' </summary>
    Private Sub triangle43_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_3.MouseMoveEvent
        triangle43_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle43_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_3.Top + 1
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle43_4. The button value and the flag are checked on every event, so
    ''' releasing the button mid-drag stops the piece at its last placed Location, even while the
    ''' flag stays True.
    ''' </summary>
    Private Sub triangle43_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_4.MouseMoveEvent
        triangle43_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle43_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_4.Top + 1
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' PointToClient subtracts Panel1's screen origin. With Panel1's client area at
                    ' screen (300, 200) and the pointer at (450, 260), the result is (150, 60).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle43_5. The edge tests read the piece's current Top and Left, which the
    ''' previous event set, so the step-in depends on where the piece already is, not on where the
    ''' pointer is.
    ''' </summary>
    Private Sub triangle43_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_5.MouseMoveEvent
        triangle43_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle43_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_5.Top + 1
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X grows from Left, not from the pointer. At Left 1 the next Left is 2, and
                    ' the event after that falls to the free branch, which puts Left back at the
                    ' pointer's X.
                    formNewPos.X = triangle43_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle43_6. The piece is raised whether or not a drag follows, so the
    ''' stacking order of overlapping pieces tracks the last piece the pointer passed over.
    ''' </summary>
    Private Sub triangle43_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_6.MouseMoveEvent
        triangle43_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle43_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_6.Top + 1
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In this branch the placed corner and the recorded pointer are the same
                    ' point, so formPos and MouseCurrentPos end the event equal.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle44_1. The handler keeps no local state; everything carried from one
    ''' event to the next lives in the piece's own Top and Left and in the form's fields.
    ''' </summary>
    Private Sub triangle44_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_1.MouseMoveEvent
        triangle44_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The order of tests matters. Swapping this test with the Left test would make a
                ' piece in the top-left corner step its X instead of its Y.
                If triangle44_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_1.Top + 1
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle44_2. With the left button down and the flag True, each event ends
    ''' with the piece placed by exactly one of the three branches below.
    ''' </summary>
    Private Sub triangle44_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_2.MouseMoveEvent
        triangle44_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle44_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A piece at Top -3 with the pointer at (90, -20) goes to (90, -2). The
                    ' pointer's Y has no effect until Top passes 1.
                    formNewPos.Y = triangle44_2.Top + 1
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle44_3. Because Top is tested before Left, a piece dragged into the
    ''' corner creeps down one pixel per event while X tracks the pointer, and Left is stepped only
    ''' once Top has passed 1.
    ''' </summary>
    Private Sub triangle44_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_3.MouseMoveEvent
        triangle44_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle44_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_3.Top + 1
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come straight from the pointer. A pointer at (75, 140) in
                    ' Panel1 puts the piece's top-left at (75, 140), however far away the piece
                    ' was before.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle44_4. A drag needs three things at once: a move event on this piece,
    ''' button value 1 and _mouseDown True.
    ''' </summary>
    Private Sub triangle44_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_4.MouseMoveEvent
        triangle44_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle44_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_4.Top + 1
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left at most 1 includes negative values. A piece at Left -6 and Top 30 with
                    ' the pointer at (-40, 55) moves to (-5, 55).
                    formNewPos.X = triangle44_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle44_5. Every branch overwrites both X and Y of formNewPos before using
    ''' it, so whatever the last handler left there never carries into this piece's position.
    ''' </summary>
    Private Sub triangle44_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_5.MouseMoveEvent
        triangle44_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle44_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 adds to the value the piece had at the start of this event. The step
                    ' is therefore relative to where the piece is, one pixel per event, however
                    ' fast the pointer moves.
                    formNewPos.Y = triangle44_5.Top + 1
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle44_6. The step-in advances only as move events arrive, so between
    ''' events a piece at the edge stays where it is.
    ''' </summary>
    Private Sub triangle44_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_6.MouseMoveEvent
        triangle44_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle44_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_6.Top + 1
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh applies to the form, so this call also repaints Panel1 and every
                    ' other piece on it, not just this one.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle42_6, applied to triangle45_1. A nudge at the left edge adds one
    ''' pixel to its own Left per move event.
    ''' </summary>
    Private Sub triangle45_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_1.MouseMoveEvent
        triangle45_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' At (200, 1) with the pointer at (230, -8), this piece goes to (230, 2). The next
                ' event finds Top 2 and sends it to the pointer's Y, here -8, which starts the
                ' climb again.
                If triangle45_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_1.Top + 1
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle45_2. When the button value is not 1, MouseNewPos, formNewPos,
    ''' formPos and MouseCurrentPos keep whatever the last dragged piece left in them.
    ''' </summary>
    Private Sub triangle45_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_2.MouseMoveEvent
        triangle45_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle45_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_2.Top + 1
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Y comes from the pointer here, so a piece sliding along the left edge
                    ' follows vertical pointer motion at full speed while X advances one pixel per
                    ' event.
                    formNewPos.X = triangle45_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle45_3. Location is set through formNewPos in one assignment, so Top
    ''' and Left change together rather than as two separate moves.
    ''' </summary>
    Private Sub triangle45_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_3.MouseMoveEvent
        triangle45_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle45_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_3.Top + 1
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle45_4. PointToClient is applied to Panel1, so placement happens in
    ''' that panel's coordinate space, and the edge tests compare against 1 in the same space.
    ''' </summary>
    Private Sub triangle45_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_4.MouseMoveEvent
        triangle45_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle45_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_4.Top + 1
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle45_5. Nothing bounds how far Top or Left can step in; the climb ends
    ''' because the test fails once the value passes 1.
    ''' </summary>
    Private Sub triangle45_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_5.MouseMoveEvent
        triangle45_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle45_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_5.Top + 1
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules for triangle45_6. Any change to the threshold of 1, the one-pixel step or the
    ''' branch order has to be repeated in all nineteen handlers to keep the pieces behaving alike.
    ''' </summary>
    Private Sub triangle45_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_6.MouseMoveEvent
        triangle45_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The test uses the piece's Top rather than the pointer, so a piece whose Top is
                ' above 1 follows the pointer even when the pointer sits on the edge.
                If triangle45_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_6.Top + 1
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
