' Drags triangle pieces, each an ActiveX TransPicture control, while the left button is held, with
' one MouseMove handler per piece and the same logic in each. A handler first raises its piece. It
' then checks the button code and the shared _mouseDown flag, reads the cursor in Panel1 client
' coordinates, and moves the piece so its Location equals that point. A piece whose Top or Left is
' 1 or less is instead stepped one pixel inward on that axis. All handlers write the same
' class-level fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so these hold whatever
' the most recent move left in them. _mouseDown is only read here, so a drag depends on it already
' being True when a move event arrives.
Option Explicit On

Imports AxTransPicture

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ' Kontrol mouse Drag form borderless

#Region "triangle 52.3 (triangle 10-12 ) "

    ''' <summary>
    ''' Places triangle52_3 from the cursor on every move event while a drag is active. No grab
    ''' offset is subtracted, so the cursor point in Panel1 coordinates becomes the Location as it
    ''' is.
    ''' </summary>
    Private Sub triangle52_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_3.MouseMoveEvent
        ' BringToFront runs before any button test, so moving over the piece with no button down
        ' still raises it above its siblings.
        triangle52_3.BringToFront()

        ' The button code must equal exactly 1, the left-button bit. A code of 3, with left and
        ' right held together, fails this test and the piece stays put.
        If e.button = 1 Then

            ' _mouseDown is one flag shared by every handler here, not one per piece. When it is
            ' False, the piece is raised but its position and the shared fields are left
            ' untouched.
            If _mouseDown Then

                ' The top test comes first. A piece touching both the top and left edges only gets
                ' its Y nudged, while its X keeps following the cursor. The margin is one pixel:
                ' a Top of 1 triggers the nudge and 2 does not.
                If triangle52_3.Top <= 1 Then
                    ' Control.MousePosition is in screen coordinates, and PointToClient shifts it
                    ' so that Panel1's client corner is (0,0). For example, screen (500,300) with
                    ' the client area at screen (400,250) gives (100,50).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Here Y ignores the cursor and steps one pixel down from the piece's
                    ' own Top on each move event, e.g. 0 becomes 1. The piece creeps inward
                    ' only while the cursor keeps moving.
                    formNewPos.Y = triangle52_3.Top + 1
                    ' formNewPos is a Point structure, so Location receives a copy of its X and Y.
                    ' Later edits to formNewPos by any handler do not move this piece.
                    triangle52_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are set in every branch. After any move they
                    ' hold this piece's new Location and the cursor point read for it.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle52_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This mirrors the top case. X steps one pixel right from the piece's
                    ' own Left, e.g. 0 becomes 1, while Y follows the cursor.
                    formNewPos.X = triangle52_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    ' In the free branch both axes come from the cursor, so a cursor at (120,80)
                    ' in Panel1 puts the piece at (120,80).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch forces a full form repaint. The two edge branches change
                    ' Location without calling Refresh.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

#End Region

#Region "triangle 52.4 (triangle 13-15 ) "
    ''' <summary>
    ''' Uses the same drag logic as the triangle52_3 handler. Every control name inside refers to
    ''' triangle52_4, so a copy made for another piece must be renamed throughout, or it will move
    ''' the wrong control.
    ''' </summary>
    Private Sub triangle52_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_4.MouseMoveEvent
        triangle52_4.BringToFront()

        ' Because this is an equality test, only the left button alone starts a drag. A
        ' right-button drag does nothing beyond the BringToFront above.
        If e.button = 1 Then

            If _mouseDown Then

                ' triangle52_4's own Top is compared here, and the one-pixel step comes from it.
                If triangle52_4.Top <= 1 Then
                    ' The cursor is read once at the top of each branch, so X and Y in one move
                    ' come from the same sample.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Starting at Top -2, four move events give -1, 0, 1 and 2. Only then does the
                    ' free branch take over.
                    formNewPos.Y = triangle52_4.Top + 1
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle52_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' At Left 1 the piece steps to Left 2, and on the next event this test fails,
                    ' so X follows the cursor again.
                    formNewPos.X = triangle52_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its child controls before the handler returns,
                    ' so each free move is drawn at once.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 52.5 (triangle 16-18 ) "
    ''' <summary>
    ''' Drags triangle52_5. The branch is chosen from the piece's position before this move, not
    ''' from the cursor, so a cursor deep inside the panel still gets edge handling while the piece
    ''' sits at Top 1 or less.
    ''' </summary>
    Private Sub triangle52_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_5.MouseMoveEvent
        triangle52_5.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' With Top 1 and Left 0, this branch wins and Y becomes 2. On the next move Top 2
                ' fails here and Left 0 passes below, so X becomes 1.
                If triangle52_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_5.Top + 1
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle52_5.Left <= 1 Then
                    ' In this branch Y keeps following the cursor. A cursor at (30,200) with the
                    ' piece at Left 0 gives Location (1,200).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle52_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    ' Only the top and left edges are tested. X and Y have no upper bound here, so
                    ' the piece can be moved past the right or bottom side of Panel1.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 52.6 (triangle 19-21 ) "
    ''' <summary>
    ''' Drags triangle52_6. The top and left tests act on separate axes, and the top test runs
    ''' first, so a piece in the corner is corrected vertically before horizontally.
    ''' </summary>
    Private Sub triangle52_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_6.MouseMoveEvent
        triangle52_6.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' The free branch can leave a negative Top when the cursor is above the panel.
                ' From Top -15 it then takes seventeen move events to reach Top 2 and return to
                ' the free branch.
                If triangle52_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step adds to Top rather than setting a fixed value, so the piece never
                    ' jumps straight to the edge; each event moves it exactly one pixel.
                    formNewPos.Y = triangle52_6.Top + 1
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle52_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left steps by one only when this handler runs, so a piece parked at the left
                    ' edge stays there until the mouse moves again over it with the drag active.
                    formNewPos.X = triangle52_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The whole form is refreshed, not just the piece, so every overlapping
                    ' control is redrawn on each free move.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 53.1 (triangle 22-24 ) "
    ''' <summary>
    ''' Drags triangle53_1. It shares the position fields with all the other handlers, so reading
    ''' formPos after a move gives this piece's Location only until another piece moves.
    ''' </summary>
    Private Sub triangle53_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_1.MouseMoveEvent
        triangle53_1.BringToFront()

        ' The button value comes from the ActiveX event arguments, not from Control.MouseButtons,
        ' so it reflects the state reported with this event.
        If e.button = 1 Then

            If _mouseDown Then

                ' The top branch wins even when the piece is also far past the left edge. With Top
                ' 0, Left -5 and the cursor at X -20, the piece goes to (-20,1).
                If triangle53_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_1.Top + 1
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle53_1.Left <= 1 Then
                    ' The piece is at or left of Left 1 but below Top 1 here, since the top branch
                    ' was tested first.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle53_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is reached only when both Top and Left were above 1 before this
                    ' move.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 53.2 (triangle 25-27 ) "
    ''' <summary>
    ''' Drags triangle53_2 with the same three-way choice, based on the piece's Top and Left before
    ''' it moves.
    ''' </summary>
    Private Sub triangle53_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_2.MouseMoveEvent
        triangle53_2.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' At Top 1, triangle53_2 steps down by one per move.
                If triangle53_2.Top <= 1 Then
                    ' In this branch only X is taken from MouseNewPos, but the whole point is
                    ' still stored in MouseCurrentPos below.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_2.Top + 1
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle53_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X is derived from the piece's Left, so a Left of -10 becomes -9, however far
                    ' the cursor has moved.
                    formNewPos.X = triangle53_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form repaints here on every free move, so rapid cursor motion triggers
                    ' many full repaints.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 53.3 (triangle 28-30 ) "
    ''' <summary>
    ''' Drags triangle53_3. The triangle-number range in the region title does not appear anywhere
    ''' in the code.
    ''' </summary>
    Private Sub triangle53_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_3.MouseMoveEvent
        triangle53_3.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' A Top of exactly 2 skips this branch, so the piece follows the cursor freely
                ' again.
                If triangle53_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A cursor at (250,-40) with the piece at Top 0 gives Location (250,1), since
                    ' the cursor's Y is ignored here.
                    formNewPos.Y = triangle53_3.Top + 1
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle53_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle53_3.Left + 1
                    ' Y comes straight from the cursor, so the piece can still be moved above the
                    ' panel while this branch corrects only its X.
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch calls Refresh, after the shared fields have been updated.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 53.4 (triangle 31-33 ) "
    ''' <summary>
    ''' Drags triangle53_4. Its body is identical to the other handlers apart from the control name.
    ''' </summary>
    Private Sub triangle53_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_4.MouseMoveEvent
        triangle53_4.BringToFront()

        ' Any button code other than 1 skips the whole drag block, including the shared-field
        ' updates.
        If e.button = 1 Then

            If _mouseDown Then

                If triangle53_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 1 gives 2 and Top 0 gives 1. Each move adds one pixel.
                    formNewPos.Y = triangle53_4.Top + 1
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle53_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left 0 gives 1, and the next event at Left 1 still lands here and gives 2.
                    formNewPos.X = triangle53_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs after Location is set, so the repaint shows the piece at its
                    ' new position.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 53.5 (triangle 34-36 ) "
    ''' <summary>
    ''' Drags triangle53_5. It raises the piece on every move, so the piece under the cursor ends up
    ''' on top of others it passes.
    ''' </summary>
    Private Sub triangle53_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_5.MouseMoveEvent
        triangle53_5.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' The margin is checked on the piece's current Top. A piece sitting exactly at Top
                ' 1 is nudged even though it is still inside the panel.
                If triangle53_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_5.Top + 1
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle53_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This uses the piece's own Left, not the shared formPos, so another piece's
                    ' last position has no effect here.
                    formNewPos.X = triangle53_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Edge moves skip this call, so only free moves force an immediate repaint.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 53.6 (triangle 37-39 ) "
    ''' <summary>
    ''' Drags triangle53_6. The drag state and the cursor point are shared fields, so nothing is
    ''' kept per piece between events.
    ''' </summary>
    Private Sub triangle53_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_6.MouseMoveEvent
        triangle53_6.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' When both Top and Left are 1 or less, only Y is corrected on this event.
                If triangle53_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_6.Top + 1
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle53_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The stepped X and the cursor's Y are combined in formNewPos before Location
                    ' is assigned, so the piece moves once per event.
                    formNewPos.X = triangle53_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The free move is the only one followed by a synchronous repaint of the form.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 54.1 (triangle 40-42 ) "
    ''' <summary>
    ''' Drags triangle54_1. The piece moves only while the button code is 1 and _mouseDown is True.
    ''' </summary>
    Private Sub triangle54_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_1.MouseMoveEvent
        triangle54_1.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' Negative values also pass, so a piece dragged off the top is pulled back one
                ' pixel per event.
                If triangle54_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_1.Top + 1
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle54_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A piece at Left -3 needs five move events to reach Left 2: -2, -1, 0, 1, 2.
                    formNewPos.X = triangle54_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the whole form, including controls that this piece did not
                    ' touch.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 54.2 (triangle 43-45 ) "
    ''' <summary>
    ''' Drags triangle54_2, raising it before the button and drag tests.
    ''' </summary>
    Private Sub triangle54_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_2.MouseMoveEvent
        triangle54_2.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' The cursor's Y is not consulted while this test passes, so dragging downward
                ' does not speed up the return.
                If triangle54_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_2.Top + 1
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle54_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Only X is stepped here, and Y follows the cursor.
                    formNewPos.X = triangle54_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh follows the assignments, so the repaint sees the updated Location.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 54.3 (triangle 46-48 ) "
    ''' <summary>
    ''' Drags triangle54_3. Its Location is set from Panel1 client coordinates.
    ''' </summary>
    Private Sub triangle54_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_3.MouseMoveEvent
        triangle54_3.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' This checks the piece before the move. A piece sent to Top 0 by the free branch
                ' is handled here on the next event.
                If triangle54_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_3.Top + 1
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle54_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left 1 becomes 2 here, which returns the piece to the free branch on the
                    ' next event.
                    formNewPos.X = triangle54_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The free branch alone repaints with Refresh.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 54.4 (triangle 49-51 ) "
    ''' <summary>
    ''' Drags triangle54_4. The same fields are overwritten by whichever piece moved last.
    ''' </summary>
    Private Sub triangle54_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_4.MouseMoveEvent
        triangle54_4.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' With Top 0, the piece goes to Top 1 and X follows the cursor.
                If triangle54_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_4.Top + 1
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle54_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With the piece at Left 0 and the cursor at (40,90), the new Location is
                    ' (1,90).
                    formNewPos.X = triangle54_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh forces an immediate repaint before the next event is handled.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 54.5 (triangle 52-54 ) "
    ''' <summary>
    ''' Drags triangle54_5, choosing the branch from its position before this move.
    ''' </summary>
    Private Sub triangle54_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_5.MouseMoveEvent
        triangle54_5.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' The top test takes priority over the left test for a piece at the corner.
                If triangle54_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_5.Top + 1
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle54_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left is stepped by exactly one pixel per move event.
                    formNewPos.X = triangle54_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only free moves repaint the form here.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 54.6 (triangle 55-57 ) "
    ''' <summary>
    ''' Drag handler for triangle54_6. The nudge value comes from this piece's own Top or
    ''' Left.
    ''' </summary>
    Private Sub triangle54_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_6.MouseMoveEvent
        triangle54_6.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' Top 1 gives 2, after which the free branch applies.
                If triangle54_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_6.Top + 1
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle54_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Y follows the cursor while X is corrected by one pixel.
                    formNewPos.X = triangle54_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the move and the shared-field updates.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 55.1 (triangle 58-60 ) "
    ''' <summary>
    ''' Drags triangle55_1. The cursor point becomes the Location directly unless an edge test
    ''' applies.
    ''' </summary>
    Private Sub triangle55_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_1.MouseMoveEvent
        triangle55_1.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' A negative Top, such as -4, becomes -3 on this event.
                If triangle55_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_1.Top + 1
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle55_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The piece's own Left, plus one, gives the new X.
                    formNewPos.X = triangle55_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs only when neither edge test matched.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 55.2 (triangle 61-63 ) "
    ''' <summary>
    ''' Drags triangle55_2, bringing it to the front on every move event.
    ''' </summary>
    Private Sub triangle55_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_2.MouseMoveEvent
        triangle55_2.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' Top 0 gives 1. Two more events, at Top 1 and then Top 2, are needed before the
                ' cursor controls Y again.
                If triangle55_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_2.Top + 1
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle55_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left -1 gives 0 on this event, and the next event still takes this branch.
                    formNewPos.X = triangle55_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is repainted after each free move.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

#Region "triangle 55.3 (triangle 64-66 ) "
    ''' <summary>
    ''' Drags triangle55_3 with the same logic as every other handler here.
    ''' </summary>
    Private Sub triangle55_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_3.MouseMoveEvent
        triangle55_3.BringToFront()

        If e.button = 1 Then

            If _mouseDown Then

                ' The top test runs first, so a piece at both edges is corrected vertically on
                ' this event.
                If triangle55_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_3.Top + 1
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle55_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' At Left 1 the piece moves to Left 2, and its Y follows the cursor.
                    formNewPos.X = triangle55_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form only after a free move.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub
#End Region

End Class
