' Lets the user drag triangle pieces around Panel1 with the left mouse button, using one
' MouseMoveEvent handler per piece that all follow the same three-way placement. Each handler
' first raises its piece to the front. Then, when the event's button value is 1 and the form-wide
' _mouseDown flag is set, it reads the screen pointer through Panel1.PointToClient and moves the
' piece so that its top-left corner sits at that point. A piece whose Top is at most 1 instead
' steps down one pixel per event while its X follows the pointer. A piece whose Left is at most 1,
' with Top above 1, steps right one pixel while its Y follows the pointer. All handlers write the
' same shared fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so after any event
' those fields describe whichever piece moved last.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles triangle17_5's ActiveX MouseMoveEvent. The position is rebuilt from the pointer on
    ''' every event rather than from a movement delta. So the piece's top-left corner lands under
    ''' the pointer, and any offset at which the piece was grabbed is lost on the first move.
    ''' </summary>
    Private Sub triangle17_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_5.MouseMoveEvent
        ' BringToFront runs before any button test. Simply passing the pointer over this piece
        ' with no button held still lifts it above overlapping siblings in the z-order.
        triangle17_5.BringToFront()
        ' e.button follows the ActiveX mouse-button mask, where 1 is the left button. Because this
        ' is an equality test, holding left together with another button (for example 3 for left
        ' plus right) does not drag.
        If e.button = 1 Then
            ' _mouseDown is one flag shared by every piece's handler. This handler only reads it,
            ' so movement needs both the flag and the left button.
            If _mouseDown Then
                ' The piece's Top is compared with the top of Panel1 plus one pixel. The top test
                ' runs first, so when both edges are close only the top nudge applies and the left
                ' nudge never runs.
                If triangle17_5.Top <= 1 Then
                    ' MousePosition is in screen coordinates. PointToClient turns it into Panel1's
                    ' client coordinates, which become negative when the pointer is above or to
                    ' the left of Panel1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still follows the pointer in this branch. A piece therefore slides
                    ' sideways along the top edge, and a Left of 1 or less is left uncorrected
                    ' while this branch keeps running.
                    formNewPos.X = MouseNewPos.X
                    ' Y steps from the piece's own Top, not from the pointer. If
                    ' its Top was 0 it becomes 1, and it grows by one on each move event
                    ' while this branch holds.
                    formNewPos.Y = triangle17_5.Top + 1
                    ' Location is read in the parent's client coordinates, so the pointer and the
                    ' corner line up only when that parent is Panel1. Trace: a free move with
                    ' pointer Y -10 puts Top at -10. Later events give -9, -8 and so on until Top
                    ' reaches 2. The free branch then places Top back at the pointer's Y, which
                    ' can be negative again.
                    triangle17_5.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by every handler and written in every
                    ' branch. After any move they hold the last placement and the Panel1-relative
                    ' pointer, whichever piece that was.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached only when the top test failed. It mirrors the top case: X
                    ' steps by one from the piece's own Left (1 becomes 2) while Y follows the
                    ' pointer.
                    If triangle17_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The step also recovers from negative values. Left -3 becomes -2, then
                        ' -1, and so on up to 2, after which the free branch puts X back on the
                        ' pointer.
                        formNewPos.X = triangle17_5.Left + 1
                        ' Y is taken from the pointer unchecked, so it may be 1 or less. The next
                        ' event then takes the top branch, because Top is tested before Left.
                        formNewPos.Y = MouseNewPos.Y
                        triangle17_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Free case: the piece is placed at the pointer's position, read from
                        ' MousePosition in Panel1's coordinates.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' No edge correction is made here. A pointer at (-4, 30) places the piece
                        ' at Left -4, Top 30, and the next event switches to the left-edge branch.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle17_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the form and its children immediately, but only in this
                        ' free branch. The two edge branches rely on the ordinary invalidation
                        ' caused by changing Location.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle17_6 by the same rules as triangle17_5. An edge
    ''' nudge here starts from this piece's own Top or Left.
    ''' </summary>
    Private Sub triangle17_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_6.MouseMoveEvent
        ' This handler and every later one repeat the same logic for their own control. Any change
        ' to the threshold of 1, the one-pixel step or the branch order has to be made in each
        ' handler to keep the pieces behaving alike.
        triangle17_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top 1 counts as touching the edge. It becomes 2, and the next event falls
                ' through to the Left test or the free branch.
                If triangle17_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_6.Top + 1
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle17_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle17_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle17_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle17_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle18_1 by the same three-way placement. The branch is picked from where the
    ''' piece ended up after the previous event, not from where the pointer is now.
    ''' </summary>
    Private Sub triangle18_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_1.MouseMoveEvent
        triangle18_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test covers 0, 1 and every negative Top. For example, Top -2 gives Y -1,
                ' then 0, 1 and 2 over the next events.
                If triangle18_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_1.Top + 1
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle18_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle18_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle18_2. The three branches differ only in where each coordinate comes from. The
    ''' free branch uses the pointer for both. The top branch uses the pointer X and Top plus 1. The
    ''' left branch uses Left plus 1 and the pointer Y.
    ''' </summary>
    Private Sub triangle18_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_2.MouseMoveEvent
        triangle18_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_2.Top + 1
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle18_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle18_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle18_3. With Top 40 and pointer Y -2, the free branch runs and sets Top to -2.
    ''' The top-edge stepping only starts on the following event.
    ''' </summary>
    Private Sub triangle18_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_3.MouseMoveEvent
        triangle18_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_3.Top + 1
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle18_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle18_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle18_4. If _mouseDown stays set while the button value is 0, move events do
    ''' nothing except BringToFront.
    ''' </summary>
    Private Sub triangle18_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_4.MouseMoveEvent
        triangle18_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_4.Top + 1
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle18_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle18_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle18_5. At the corner, with Top 0 and Left 0, the top branch gives Y 1 and X at
    ''' the pointer. Left is nudged only after Top has climbed past 1.
    ''' </summary>
    Private Sub triangle18_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_5.MouseMoveEvent
        triangle18_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_5.Top + 1
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle18_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle18_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle18_6 by the same rules. The edge tests compare against Panel1's top and left
    ''' edges plus one pixel.
    ''' </summary>
    Private Sub triangle18_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_6.MouseMoveEvent
        triangle18_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is in the parent's client coordinates, so this is a test against the fixed
                ' value 1 in those coordinates.
                If triangle18_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_6.Top + 1
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle18_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle18_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle18_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle19_1 by the same rules. An edge nudge continues from this piece's own
    ''' location.
    ''' </summary>
    Private Sub triangle19_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_1.MouseMoveEvent
        ' Because the z-order changes on every move event, whichever piece the pointer last
        ' crossed is drawn on top, even without a button held.
        triangle19_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_1.Top + 1
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle19_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle19_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle19_2. formNewPos is reused across events and handlers. Every branch sets both
    ''' X and Y before assigning Location, so no coordinate carries over from another piece.
    ''' </summary>
    Private Sub triangle19_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_2.MouseMoveEvent
        triangle19_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_2.Top + 1
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle19_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle19_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle19_3. MousePosition is read fresh inside each branch, so the piece follows the
    ''' pointer as it is when the handler runs, not any coordinates carried in e.
    ''' </summary>
    Private Sub triangle19_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_3.MouseMoveEvent
        triangle19_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_3.Top + 1
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle19_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle19_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle19_4. Free-branch example: a pointer that maps to (120, 45) in Panel1 sets
    ''' Location, formPos and MouseCurrentPos all to (120, 45).
    ''' </summary>
    Private Sub triangle19_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_4.MouseMoveEvent
        triangle19_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_4.Top + 1
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle19_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle19_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle19_5. The flag is written here as an explicit comparison with True; the
    ''' placement logic is otherwise the same as in the earlier handlers.
    ''' </summary>
    Private Sub triangle19_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_5.MouseMoveEvent
        triangle19_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle19_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_5.Top + 1
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle19_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle19_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle19_6 by the same rules. Near the top edge Y grows by one per event, for
    ''' example 0, 1, 2, while X tracks the pointer.
    ''' </summary>
    Private Sub triangle19_6_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_6.MouseMoveEvent
        triangle19_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_6.Top + 1
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Left-branch trace: with Top 30, Left 1 and pointer Y 80, Location becomes
                    ' (2, 80). The next event sees Left 2 and follows the pointer on both axes.
                    If triangle19_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle19_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle19_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle20_1. Nothing limits the right or bottom edges, so the pointer can carry the
    ''' piece past Panel1's far sides, where it is simply placed at the pointer.
    ''' </summary>
    Private Sub triangle20_1_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_1.MouseMoveEvent
        triangle20_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle20_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_1.Top + 1
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle20_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle20_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle20_2. Only the left and top edges get the one-pixel stepping. A piece at Top
    ''' -50 needs 52 move events to step up to Top 2, even after the pointer has returned inside
    ''' Panel1, before it jumps back under the pointer.
    ''' </summary>
    Private Sub triangle20_2_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_2.MouseMoveEvent
        triangle20_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle20_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_2.Top + 1
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle20_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle20_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle20_3. The nesting order matters. Swapping the top and left tests would let the
    ''' left nudge win at the corner, which would change which coordinate follows the pointer there.
    ''' </summary>
    Private Sub triangle20_3_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_3.MouseMoveEvent
        triangle20_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle20_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_3.Top + 1
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle20_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle20_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle20_4 by the same rules. An edge nudge starts from this piece's own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle20_4_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_4.MouseMoveEvent
        triangle20_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle20_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because Top plus 1 is read from the control itself, two quick events step it
                    ' twice. Top 0 becomes 1 and then 2, whatever the pointer does meanwhile.
                    formNewPos.Y = triangle20_4.Top + 1
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle20_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle20_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle20_5. Like every handler here, it changes only the piece's Location and the
    ''' shared position fields. It does nothing beyond BringToFront when the button value is not 1
    ''' or the flag is unset.
    ''' </summary>
    Private Sub triangle20_5_MouseMoveEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_5.MouseMoveEvent
        triangle20_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle20_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_5.Top + 1
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle20_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle20_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle20_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' As in each handler, only this free branch forces a repaint. A piece
                        ' stepping along an edge relies on the invalidation that follows its
                        ' Location change.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

End Class
