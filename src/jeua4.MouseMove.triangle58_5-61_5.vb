' Lets the user drag each of the pieces triangle58_5 to triangle61_5 around Panel1 with the mouse.
' Each piece has its own MouseMoveEvent handler, and all the handlers follow the same steps. Each
' handler raises its piece above its siblings. Then, only while e.button is 1 and the form's
' _mouseDown flag is True, it converts the screen cursor position into Panel1 client coordinates
' and puts the piece's top-left corner there. A piece whose Top or Left is 1 or less is not moved
' straight to the cursor on that axis but nudged inward by one pixel per event. Every handler
' writes the same form fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so after any
' move they describe whichever piece moved last, and _mouseDown must already be True before a move
' has any effect.
Imports System.Data.OleDb
Imports System
Imports System.Drawing.Drawing2D
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every MouseMoveEvent of triangle58_5, whether or not a button is held; the drag
    ''' itself happens only inside the two nested tests below.
    ''' </summary>
    Private Sub triangle58_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_5.MouseMoveEvent
        ' Raising the piece comes before the button test, so just passing the cursor over it with
        ' no button down still puts it above the pieces that overlap it.
        triangle58_5.BringToFront()
        ' Both this test and the _mouseDown test must pass; a move with another button value, or
        ' with e.button 1 but _mouseDown False, changes only the z-order.
        If (e.button = 1) Then
            If _mouseDown = True Then
                ' The Top test is checked before the Left test, so a piece in the top-left corner,
                ' say Top 0 and Left 0, takes this branch: its X jumps to the cursor while Y
                ' creeps to 1, and the Left rule applies only once Top is above 1.
                If (triangle58_5.Top <= 1) Then
                    ' Control.MousePosition is in screen coordinates, and PointToClient maps it
                    ' into Panel1's client area; a cursor at screen (500, 300) over a panel whose
                    ' client origin is at screen (200, 100) gives (300, 200).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X takes the cursor's panel X unchanged; only Y is held back in this branch.
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the mouse and grows by 1 per event while X still follows the
                    ' mouse. With the piece's Top at 0 it lands at Y 1, then 2 on the next
                    ' move, until the top test fails and the mouse takes over again.
                    formNewPos.Y = triangle58_5.Top + 1
                    ' Setting Location puts the piece's top-left corner, not the point where it
                    ' was grabbed, at the new position, so on the first move the piece jumps so
                    ' that its corner is under the cursor.
                    triangle58_5.Location = formNewPos
                    ' formPos and MouseCurrentPos are written in every branch but never read in
                    ' these handlers; they keep the last placed position and the last cursor
                    ' point.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle58_5.Left <= 1) Then
                    ' This branch is reached only with Top at least 2, so the piece is already
                    ' below the top edge; it is taken again on each event while Left stays at 1 or
                    ' less, e.g. Left 1 becomes 2 and the next event falls through to the
                    ' cursor-following branch.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X ignores the mouse and grows by 1 per event while Y follows the mouse, e.g.
                    ' from X 0 to 1, then 2.
                    formNewPos.X = triangle58_5.Left + 1
                    ' Y here is the cursor's panel Y, so vertical dragging stays free while the
                    ' piece is held near the left edge.
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reached when Top and Left are both at least 2; both coordinates come
                    ' straight from the cursor with no limit, so this branch can carry the piece
                    ' to 1 or below, even negative, after which an edge branch takes over on the
                    ' next event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch forces an immediate repaint of the form and its child
                    ' controls; the two edge branches leave the screen update to the move alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag steps as the triangle58_5 handler, applied to triangle58_6; a change to the edge
    ''' rules must be made in each handler separately, since none of them calls a shared routine.
    ''' </summary>
    Private Sub triangle58_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_6.MouseMoveEvent
        triangle58_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle58_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With a negative start the nudge is slow: at Top -5, Y goes to -4, -3 and so
                    ' on, taking seven move events to reach 2 before the cursor controls Y again.
                    formNewPos.Y = triangle58_6.Top + 1
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle58_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle59_1; the edge tests read the piece's own Top and Left before it moves, so the
    ''' branch chosen depends on where the previous event left the piece, not on where the cursor is
    ''' now.
    ''' </summary>
    Private Sub triangle59_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_1.MouseMoveEvent
        triangle59_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle59_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_1.Top + 1
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle59_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Left -3 and Top above 1, the piece goes to -2, -1, 0, 1 and 2 over five
                    ' events; only then does X follow the cursor.
                    formNewPos.X = triangle59_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle59_2; it reads and writes the same MouseNewPos and formNewPos fields as every
    ''' other handler here, so those fields hold values only for the piece that handled the latest
    ''' event.
    ''' </summary>
    Private Sub triangle59_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_2.MouseMoveEvent
        triangle59_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle59_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top of exactly 1 still counts as the edge: it becomes 2, and the next event
                    ' no longer takes this branch.
                    formNewPos.Y = triangle59_2.Top + 1
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle59_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle59_3; with the button up or _mouseDown False, nothing after BringToFront runs,
    ''' so the piece's position and the shared position fields stay as they were.
    ''' </summary>
    Private Sub triangle59_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_3.MouseMoveEvent
        triangle59_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle59_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_3.Top + 1
                    triangle59_3.Location = formNewPos
                    ' In both edge branches formPos gets the nudged position rather than the
                    ' cursor point, so formPos and MouseCurrentPos can differ on the held axis,
                    ' e.g. formPos Y 1 against a cursor Y of -40.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle59_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle59_4; only one edge rule applies per event, so a piece at Top 0 and Left 0
    ''' corrects only Y this time, and Left is corrected on later events only if it is still 1 or
    ''' less once Top has passed 1.
    ''' </summary>
    Private Sub triangle59_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_4.MouseMoveEvent
        triangle59_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle59_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_4.Top + 1
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle59_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free placement takes the cursor point as it is: a cursor at panel point
                    ' (120, 80) puts the piece's top-left at (120, 80), whatever the piece's size.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle59_5; the one-pixel nudge depends on how many events arrive, not on how far
    ''' the cursor moved, so a slow drag and a fast drag near an edge creep at the same rate per
    ''' event.
    ''' </summary>
    Private Sub triangle59_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_5.MouseMoveEvent
        triangle59_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle59_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_5.Top + 1
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle59_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs after Location and the shared fields are set, so the repaint
                    ' shows the piece in its new place.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle59_6 with the same three-way choice: top edge first, then left edge, then free
    ''' placement.
    ''' </summary>
    Private Sub triangle59_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_6.MouseMoveEvent
        triangle59_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle59_6.Top <= 1) Then
                    ' The cursor is read from Control.MousePosition rather than from the event
                    ' arguments, so it reflects where the cursor is when the handler runs.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_6.Top + 1
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle59_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle60_1; nothing here checks the right or bottom edges, so only Top and Left are
    ''' kept from staying at 1 or less.
    ''' </summary>
    Private Sub triangle60_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_1.MouseMoveEvent
        triangle60_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle60_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_1.Top + 1
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle60_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' If the cursor is outside Panel1, the converted point is used as it is; a
                    ' cursor 30 pixels left of the panel gives X -30, and the left rule applies
                    ' from the next event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle60_2, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle60_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_2.MouseMoveEvent
        triangle60_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle60_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y advances from the piece's own Top, so the change does not depend on the
                    ' cursor's Y; moving the cursor down 50 pixels still adds only 1.
                    formNewPos.Y = triangle60_2.Top + 1
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle60_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_3, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle60_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_3.MouseMoveEvent
        triangle60_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle60_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_3.Top + 1
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle60_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X advances from Left by one whatever the cursor's X is, so the piece cannot
                    ' be pulled further left while this branch holds.
                    formNewPos.X = triangle60_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle60_4, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle60_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_4.MouseMoveEvent
        triangle60_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle60_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_4.Top + 1
                    ' Location is set once with both coordinates, so the piece moves in a single
                    ' step rather than horizontally and then vertically.
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle60_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_5, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle60_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_5.MouseMoveEvent
        ' BringToFront changes only the order among the piece's sibling controls; because it runs
        ' on every move event, the piece stays on top while dragged across other pieces.
        triangle60_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle60_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_5.Top + 1
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle60_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle60_6, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle60_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_6.MouseMoveEvent
        triangle60_6.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle60_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_6.Top + 1
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos gets the real cursor point even though the piece was held
                    ' back on Y, so it tracks the cursor rather than the piece.
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle60_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle61_1, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle61_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_1.MouseMoveEvent
        triangle61_1.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle61_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_1.Top + 1
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle61_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Starting from Left 0 with Top at 10, the piece's X goes to 1 and then 2 over
                    ' two events, while its Y follows the cursor both times.
                    formNewPos.X = triangle61_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle61_2, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle61_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_2.MouseMoveEvent
        triangle61_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle61_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_2.Top + 1
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle61_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle61_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' For a piece at Top 40 and Left 40 and a cursor at panel point (60, 55),
                    ' neither edge test holds, so the piece goes to (60, 55) and the form is
                    ' repainted.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_3, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle61_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_3.MouseMoveEvent
        triangle61_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle61_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' At Top 0, a drag with the cursor at panel Y 200 still leaves the piece at Y
                    ' 1 after this event; it reaches the cursor's Y only after Top passes 1.
                    formNewPos.Y = triangle61_3.Top + 1
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle61_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle61_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
    ''' Drags triangle61_4, following the same steps as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle61_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_4.MouseMoveEvent
        triangle61_4.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle61_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_4.Top + 1
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle61_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left is tested only after Top, so this nudge never runs in the same event as
                    ' the top nudge.
                    formNewPos.X = triangle61_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_5, the last of the pieces handled here, with the same edge rules as the
    ''' others.
    ''' </summary>
    Private Sub triangle61_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_5.MouseMoveEvent
        triangle61_5.BringToFront()
        If (e.button = 1) Then
            If _mouseDown = True Then
                If (triangle61_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_5.Top + 1
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle61_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle61_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every other handler, only free placement repaints the form; edge
                    ' nudges of this piece leave the repaint to the move itself.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
End Class
