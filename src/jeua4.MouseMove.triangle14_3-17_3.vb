' Drags the triangle pieces triangle14_3 through triangle17_3 around Panel1 with the left mouse
' button, using one MouseMove handler per piece, each with the same body. Each handler raises its
' piece in z-order, then acts only while e.button is 1 and the form-level _mouseDown flag is set;
' this file reads that flag but never sets it. The pointer's screen position is turned into Panel1
' coordinates and the piece is moved there, except when its Top or Left is at most 1; in that case
' that axis is nudged one pixel from the piece's own position. Every move writes the same shared
' fields formNewPos, formPos and MouseCurrentPos, so they keep the values from whichever piece
' moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse move the triangle14_3 control reports, not only during a drag, and the
    ''' tests below decide whether the piece moves. When it does move, the result is a new Location
    ''' for the piece and fresh values in the shared position fields.
    ''' </summary>
    Private Sub triangle14_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_3.MouseMoveEvent
        ' Raising the piece comes before any test, so just passing the pointer over it puts it
        ' above overlapping siblings, even with no button held.
        triangle14_3.BringToFront()
        ' Only a button value of exactly 1 continues. Any other value, including no button held,
        ' leaves the piece where it is.
        If e.button = 1 Then
            ' _mouseDown is a form-level flag set outside this file. When it is false, the handler
            ' does nothing beyond the z-order change above.
            If _mouseDown Then
                ' The top-edge test runs first. A piece at both edges, say at (0, 0), gets its Y
                ' nudged and its X taken from the pointer, and the left-edge test is not reached
                ' on that event.
                If triangle14_3.Top <= 1 Then
                    ' Control.MousePosition is in screen coordinates, and PointToClient turns it
                    ' into Panel1 client coordinates. A pointer at screen (500, 300) over a panel
                    ' whose client origin sits at screen (200, 100) gives (300, 200).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows from the piece's own Top rather than from the pointer. With the piece
                    ' at (40, 0) and the pointer at (25, 0), the piece lands at (25, 1).
                    ' Repeated events keep adding one while the test still holds.
                    formNewPos.Y = triangle14_3.Top + 1
                    triangle14_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are written but never read in this file. Code
                    ' elsewhere that reads them sees the values from the last branch taken by
                    ' whichever piece moved last.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Leaving here skips the left-edge test and Me.Refresh, so an edge nudge does
                    ' not force an immediate repaint of the form.
                    Exit Sub
                End If
                ' Reached only when Top is above 1. A piece with Left -5 steps to -4, then -3, one
                ' pixel per move event, while its Y keeps tracking the pointer.
                If triangle14_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top case: X is the piece's own Left plus one, and Y follows the
                    ' pointer. With the piece at (1, 40) and the pointer at (0, 60), the piece
                    ' lands at (2, 60).
                    formNewPos.X = triangle14_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in the top case, the early exit skips Me.Refresh.
                    Exit Sub
                End If
                ' Neither edge test matched, so the location is set straight from MousePosition,
                ' read in Panel1, with no offset for where on the piece it was grabbed.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle14_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                ' Refresh redraws the form and its child controls at once. Only this free-move
                ' branch calls it.
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves triangle14_4 by the same sequence as the triangle14_3 handler and writes the same
    ''' shared fields.
    ''' </summary>
    Private Sub triangle14_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_4.MouseMoveEvent
        triangle14_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' With triangle14_4 at Top -2 and the pointer at (80, 40) in Panel1, this branch
                ' puts the piece at (80, -1). Later events step Y to 0, 1 and then 2, after which
                ' this test fails.
                If triangle14_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The nudge starts from the piece's own Top.
                    formNewPos.Y = triangle14_4.Top + 1
                    triangle14_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' A piece at (1, 90) with the pointer at (50, 120) goes to (2, 120). At Left 2,
                ' the next event falls through to the free branch.
                If triangle14_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' If the pointer's Panel1 X is 0 or 1 here, the piece's Left becomes at most 1, so
                ' the next event takes the left-edge branch.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle14_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves triangle14_5 by the same rules. Both X and Y of the shared formNewPos are rewritten in
    ''' every branch before Location is set, so no value left by another piece carries into this
    ''' one.
    ''' </summary>
    Private Sub triangle14_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_5.MouseMoveEvent
        triangle14_5.BringToFront()
        ' The test reads the button from the ActiveX event arguments rather than from the form's
        ' own mouse state.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle14_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The piece's own Top plus one: a Top of 0 puts the piece at Y 1, with X
                    ' taken from the pointer.
                    formNewPos.Y = triangle14_5.Top + 1
                    triangle14_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Only a Top above 1 reaches here. The Y taken from the pointer may itself be 0 or
                ' 1, which sends the next event to the top-edge branch.
                If triangle14_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' The pointer may be anywhere, so the piece can land past Panel1's right or bottom
                ' side, because only the top and left edges are tested.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle14_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle14_6 the same way. No piece-specific state is kept, so the piece is
    ''' identified only by the Handles clause and the control named on each line.
    ''' </summary>
    Private Sub triangle14_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_6.MouseMoveEvent
        triangle14_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 still counts as the edge and gives Y 2. A Top of 2 goes on to
                ' the left-edge test.
                If triangle14_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_6.Top + 1
                    triangle14_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle14_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A Left of 1 gives X 2. A Left of 0 gives X 1, after which one more event is
                    ' needed before the free branch is reached.
                    formNewPos.X = triangle14_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Trace: with the piece at (120, 60) and the pointer at (150, 75) in Panel1, both
                ' edge tests fail and the piece moves to (150, 75).
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle14_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same drag rule as triangle14_3, with the same shared fields.
    ''' </summary>
    Private Sub triangle15_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_1.MouseMoveEvent
        ' This happens on every move event for this control, before the button check.
        triangle15_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle15_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Repeated move events at the edge add one each time: 0, 1, 2, until the
                    ' Top test no longer holds.
                    formNewPos.Y = triangle15_1.Top + 1
                    triangle15_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' In this branch Y follows the pointer at once while X steps by one, so the piece
                ' slides along the left edge as the pointer moves up or down.
                If triangle15_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Each event reads the pointer once, in whichever branch runs. The piece follows
                ' only the latest position, and the previous MouseCurrentPos plays no part in
                ' where it lands.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle15_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle15_2 with the same logic as the others. There is no shared helper,
    ''' so a change to the drag rule must be repeated in each handler to keep the pieces alike.
    ''' </summary>
    Private Sub triangle15_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_2.MouseMoveEvent
        triangle15_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Example: a piece at (0, 1) with the pointer at (0, 30) goes to (0, 2). On the
                ' next event Top is 2 and Left is 0, so the left branch sets X to 1 while Y
                ' follows the pointer.
                If triangle15_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_2.Top + 1
                    triangle15_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle15_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Only a piece with Top and Left both above 1 reaches this point.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle15_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle15_3.
    ''' </summary>
    Private Sub triangle15_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_3.MouseMoveEvent
        triangle15_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A negative Top, such as one set by the free branch when the pointer's Panel1 Y
                ' was negative, is caught here too and rises by one pixel per event.
                If triangle15_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_3.Top + 1
                    triangle15_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle15_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Here the whole Location comes from the pointer, so a single event can move the
                ' piece any distance.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle15_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle15_4.
    ''' </summary>
    Private Sub triangle15_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_4.MouseMoveEvent
        triangle15_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The <= 1 bound lets the nudge carry the piece past 1. From Top 1 it reaches 2 in
                ' one event, and later events are handled by the other branches.
                If triangle15_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_4.Top + 1
                    triangle15_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle15_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The piece's own Left plus one: a Left of 0 puts the piece at X 1, with Y
                    ' taken from the pointer.
                    formNewPos.X = triangle15_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Reached when neither edge test holds. The Refresh below runs only on this path.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle15_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same drag rule as triangle14_3. The free branch places the piece exactly at
    ''' MousePosition, read in Panel1.
    ''' </summary>
    Private Sub triangle15_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_5.MouseMoveEvent
        ' The z-order change does not depend on _mouseDown, so hovering over this piece also
        ' raises it.
        triangle15_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' With the pointer at (64, 0) and the piece at Top 0, the piece goes to (64, 1).
                ' The Exit Sub then leaves MouseCurrentPos at (64, 0) and formPos at (64, 1).
                If triangle15_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_5.Top + 1
                    triangle15_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle15_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle15_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle15_6.
    ''' </summary>
    Private Sub triangle15_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_6.MouseMoveEvent
        triangle15_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is compared in the piece's parent coordinates, while the X assigned here
                ' comes from Panel1 coordinates.
                If triangle15_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_6.Top + 1
                    triangle15_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Example: Left -1 with the pointer at Panel1 (5, 44) gives (0, 44). The next
                ' event still meets the test and gives (1, y).
                If triangle15_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle15_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle16_1.
    ''' </summary>
    Private Sub triangle16_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_1.MouseMoveEvent
        triangle16_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The button and _mouseDown tests above must both pass before either edge test
                ' runs.
                If triangle16_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_1.Top + 1
                    triangle16_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle16_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' The free branch is also where a drag normally ends up, since each edge branch
                ' lifts its axis by one until the test fails.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle16_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle16_2.
    ''' </summary>
    Private Sub triangle16_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_2.MouseMoveEvent
        triangle16_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Each pass through this branch adds exactly one to Y whatever the pointer's Y is,
                ' so pulling the pointer far down does not speed up the climb.
                If triangle16_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_2.Top + 1
                    triangle16_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle16_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' A pointer at Panel1 (200, 150) puts the piece's top-left corner at (200, 150).
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle16_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same drag rule as triangle14_3. An edge nudge moves the piece by one pixel from its
    ''' own position.
    ''' </summary>
    Private Sub triangle16_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_3.MouseMoveEvent
        ' As in the other handlers, the raise happens before the button test.
        triangle16_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle16_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_3.Top + 1
                    triangle16_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' The Y from the pointer is not range-checked here, so it can be negative. The
                ' next event then enters the top-edge branch.
                If triangle16_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle16_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle16_4.
    ''' </summary>
    Private Sub triangle16_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_4.MouseMoveEvent
        triangle16_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' After this branch, Top is one more than before, so from Top 0 this piece needs
                ' two more events to clear the edge.
                If triangle16_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_4.Top + 1
                    triangle16_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle16_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Both edge tests failed, so Location is set straight from the pointer.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle16_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle16_5.
    ''' </summary>
    Private Sub triangle16_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_5.MouseMoveEvent
        triangle16_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle16_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_5.Top + 1
                    triangle16_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' This test runs only after the top test failed, so a piece here always has Top of
                ' at least 2 before the move.
                If triangle16_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle16_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                ' This repaint is the last step of the free branch. Setting Location alone does
                ' not force an immediate redraw of the form.
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle16_6.
    ''' </summary>
    Private Sub triangle16_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_6.MouseMoveEvent
        triangle16_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Example: with the piece at (70, 1) and the pointer at (90, -4), the piece goes
                ' to (90, 2). The pointer's negative Y is ignored on this event.
                If triangle16_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_6.Top + 1
                    triangle16_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle16_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Example: at Top 2 and Left 2 with the pointer at (3, 3), the piece goes to (3,
                ' 3) and takes neither edge branch on this event.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle16_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle17_1.
    ''' </summary>
    Private Sub triangle17_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_1.MouseMoveEvent
        triangle17_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The edge branches leave Me.Refresh out, so only free moves force a full repaint.
                If triangle17_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_1.Top + 1
                    triangle17_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle17_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A Left of 0 becomes 1, and a Left of 1 becomes 2.
                    formNewPos.X = triangle17_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle17_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same drag rule as triangle14_3. Nudges build on the piece's own Top or
    ''' Left.
    ''' </summary>
    Private Sub triangle17_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_2.MouseMoveEvent
        ' This piece is raised above its siblings before anything else runs.
        triangle17_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle17_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_2.Top + 1
                    triangle17_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' Example: a piece at (0, 10) with the pointer at (40, 90) goes to (1, 90).
                If triangle17_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle17_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle17_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule, applied to triangle17_3, the last handler in this file.
    ''' </summary>
    Private Sub triangle17_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_3.MouseMoveEvent
        triangle17_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The same <= 1 bound as the other handlers, so Top values of 1, 0 or below all
                ' take this branch.
                If triangle17_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_3.Top + 1
                    triangle17_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                If triangle17_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle17_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Exit Sub
                End If
                ' The final free move stores the pointer's Panel1 position in both MouseCurrentPos
                ' and formPos, so the two are equal afterwards.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle17_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Me.Refresh()
            End If
        End If
    End Sub

End Class
