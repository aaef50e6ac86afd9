' Lets the user drag triangle pieces across Panel1 with the mouse: each MouseMoveEvent handler
' first raises its piece above its siblings, then moves it only while button value 1 is reported
' and _mouseDown is True. Every handler applies the same three-way rule, in the same order. A
' piece whose Top is 1 or less is pushed down one pixel while X follows the pointer. Otherwise, a
' piece whose Left is 1 or less is pushed right one pixel while Y follows the pointer. Otherwise,
' the piece's top-left corner goes exactly to the pointer and the form repaints. All handlers
' share the form fields formNewPos, formPos, MouseNewPos and MouseCurrentPos and the single
' _mouseDown flag, and each handler writes the position fields in the same order.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every pointer move over triangle55_5, whether or not a button is pressed. Its only
    ''' inputs are e.button, _mouseDown, the global pointer position and the piece's own Top and
    ''' Left.
    ''' </summary>
    Private Sub triangle55_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_5.MouseMoveEvent
        ' Comes before the button test, so merely hovering over the piece puts it in front of
        ' overlapping siblings. A dragged piece is raised again on every move and stays on top.
        triangle55_5.BringToFront()
        ' Any button value other than 1, including the value sent when nothing is pressed, ends
        ' the handler here, so the piece never moves on a plain hover.
        If Not e.button = 1 Then
            Return
        End If
        ' Both conditions must hold: button value 1 and _mouseDown True. With _mouseDown False,
        ' the event does nothing beyond the BringToFront above.
        If _mouseDown Then
            ' Compares the piece's Top with Panel1's top edge plus one pixel. Once the piece
            ' reaches that line, it stops following the pointer vertically.
            If triangle55_5.Top <= 1 Then
                ' MousePosition is in screen coordinates, and PointToClient turns it into Panel1
                ' client coordinates. Location is measured in the piece's parent coordinates, so
                ' the two agree when that parent is Panel1.
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                ' Moves the piece down one pixel per move event from its own Top, instead of
                ' taking the pointer's Y. Example: the piece at (120, 0) with the pointer at (130,
                ' 0) gives (130, 1).
                formNewPos.Y = triangle55_5.Top + 1
                triangle55_5.Location = formNewPos
                ' formPos keeps the placed location and MouseCurrentPos keeps this event's pointer
                ' reading. The next position is computed from a fresh pointer reading and the
                ' piece's own edges, not from these stored values.
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                ' Returning here skips the Left test and the Me.Refresh call, so an edge step is
                ' not followed by an immediate repaint of the form.
                Return
            End If
            ' This test is reached only when Top is 2 or more. A piece in the top-left corner is
            ' therefore handled by the Top branch and keeps following the pointer horizontally.
            If triangle55_5.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                ' Example: the piece at (1, 200) with the pointer at (0, 210) gives (2, 210).
                formNewPos.X = triangle55_5.Left + 1
                ' Y follows the pointer while X steps right one pixel per event. Trace from Left
                ' -3: the next events set Left to -2, -1, 0, 1 and 2, five events in all, and
                ' after that the free path takes over.
                formNewPos.Y = MouseNewPos.Y
                triangle55_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Free drag: the piece's top-left corner goes exactly to the pointer, with no offset
            ' from the point where it was grabbed. Example: a piece at (100, 100) grabbed 10
            ' pixels right of and below its corner jumps from (100, 100) to (110, 110) on the
            ' first move.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle55_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            ' Refresh repaints the form and its child controls at once. Only this free-drag path
            ' calls it.
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same three-way rule as triangle55_5, reading and moving triangle55_6.
    ''' </summary>
    Private Sub triangle55_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_6.MouseMoveEvent
        triangle55_6.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' Trace: from Top -2, four successive events set Top to -1, 0, 1 and 2. From Top 2
            ' onward, the free path below lets the pointer set Y again, which can send the piece
            ' back above the edge.
            If triangle55_6.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle55_6.Top + 1
                triangle55_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' With Top at 2 or more and Left at 1, this event moves the piece to Left 2, and Y
            ' stays with the pointer.
            If triangle55_6.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle55_6.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle55_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            ' X and Y of the shared formNewPos are both rewritten from the same pointer reading
            ' before Location is set. No coordinate left over from another piece's drag carries
            ' into this one.
            triangle55_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle55_5, applied to triangle56_1. It shares formNewPos with every
    ''' other piece; an edge nudge starts from its own Top or Left.
    ''' </summary>
    Private Sub triangle56_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_1.MouseMoveEvent
        ' This call also runs when the button test below fails, so passing the pointer over
        ' triangle56_1 reorders it even without a drag.
        triangle56_1.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' The test uses <= rather than =, so a piece dragged past the edge to a negative Top
            ' is also caught and moved back down one pixel per event.
            If triangle56_1.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                ' Example: Top 1 with the pointer at (40, -15) gives (40, 2). If the next event
                ' finds the pointer at (42, -15), the free path places the piece at (42, -15), and
                ' the event after that steps it to Y -14. Holding the pointer above the edge
                ' therefore makes the piece alternate between free placement and one-pixel steps.
                formNewPos.Y = triangle56_1.Top + 1
                triangle56_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle56_1.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle56_1.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle56_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle56_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            ' Repaints the form after a free move. The two edge branches return before reaching
            ' this line.
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Identical to the other handlers, except that every read and write targets triangle56_2.
    ''' </summary>
    Private Sub triangle56_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_2.MouseMoveEvent
        triangle56_2.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        ' _mouseDown is one field shared by every handler, not one per piece. Whichever piece
        ' receives a move event while it is True, with button value 1, is the piece that moves.
        If _mouseDown Then
            If triangle56_2.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle56_2.Top + 1
                triangle56_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle56_2.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                ' Example: Left 0, Top 50, pointer at (-8, 60) gives (1, 60). X ignores the
                ' pointer until Left rises above 1.
                formNewPos.X = triangle56_2.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle56_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle56_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same rules, applied to triangle56_3.
    ''' </summary>
    Private Sub triangle56_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_3.MouseMoveEvent
        triangle56_3.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' The test reads the position the previous event left the piece at, because Location
            ' is assigned only further down in this handler.
            If triangle56_3.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle56_3.Top + 1
                triangle56_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle56_3.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle56_3.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle56_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Reached only when Top and Left are both 2 or more.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle56_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Moves triangle56_4 by the same rules. It changes nothing but the piece's Location, its
    ''' z-order and the four shared position fields.
    ''' </summary>
    Private Sub triangle56_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_4.MouseMoveEvent
        triangle56_4.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            If triangle56_4.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                ' On this path Top was at most 1, so the new Y is at most 2. The pointer's Y is
                ' not used here.
                formNewPos.Y = triangle56_4.Top + 1
                triangle56_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle56_4.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                ' On this path Left was at most 1, so the new X is at most 2. The pointer's X is
                ' not used here.
                formNewPos.X = triangle56_4.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle56_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle56_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same three-way rule, applied to triangle56_5.
    ''' </summary>
    Private Sub triangle56_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_5.MouseMoveEvent
        triangle56_5.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' Example: Top 1 and Left 0 take this branch, not the Left one. The result is Y 2 with
            ' X from the pointer, so the left-edge step is skipped while the piece is at the top.
            If triangle56_5.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle56_5.Top + 1
                triangle56_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle56_5.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle56_5.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle56_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Example: the pointer at screen point (500, 300), with Panel1's client origin at
            ' screen (200, 100), gives Panel1 point (300, 200), which becomes the new Location.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle56_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle55_5, applied to triangle56_6. Edge limits are measured against
    ''' Panel1's top and left edges plus one.
    ''' </summary>
    Private Sub triangle56_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_6.MouseMoveEvent
        triangle56_6.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' Top is read from the control itself, so this test always sees the piece's current
            ' position, whatever last set it.
            If triangle56_6.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle56_6.Top + 1
                triangle56_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle56_6.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle56_6.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle56_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle56_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle57_1, with the same order of checks: button value, _mouseDown, top edge,
    ''' left edge, free drag.
    ''' </summary>
    Private Sub triangle57_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_1.MouseMoveEvent
        triangle57_1.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            If triangle57_1.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                ' Trace from Top -1: this event sets Y to 0, the next to 1 and the next to 2, and
                ' only then does the pointer's Y take over.
                formNewPos.Y = triangle57_1.Top + 1
                triangle57_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle57_1.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle57_1.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle57_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle57_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same rules, applied to triangle57_2.
    ''' </summary>
    Private Sub triangle57_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_2.MouseMoveEvent
        triangle57_2.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        ' With _mouseDown False, the piece is only raised. Nothing is written to formNewPos,
        ' formPos, MouseNewPos or MouseCurrentPos.
        If _mouseDown Then
            If triangle57_2.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle57_2.Top + 1
                triangle57_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle57_2.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle57_2.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle57_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' PointToClient can return coordinates below 0 or beyond Panel1's size when the
            ' pointer is outside it. This path uses them as they are, and only the top and left
            ' sides get a step back on later events.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle57_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle55_5. It shares formNewPos with every other piece; an edge
    ''' nudge starts from its own Top or Left.
    ''' </summary>
    Private Sub triangle57_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_3.MouseMoveEvent
        triangle57_3.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' An edge step happens once per move event, so how fast the piece returns depends on
            ' how often the pointer moves, not on how far.
            If triangle57_3.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle57_3.Top + 1
                triangle57_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle57_3.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle57_3.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle57_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle57_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same three-way rule, applied to triangle57_4.
    ''' </summary>
    Private Sub triangle57_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_4.MouseMoveEvent
        triangle57_4.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            If triangle57_4.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle57_4.Top + 1
                triangle57_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Example: Top 30, Left 1, pointer at (-20, 45) gives (2, 45). The next move with Top
            ' still 45 takes the free path.
            If triangle57_4.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle57_4.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle57_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle57_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same rules, applied to triangle57_5.
    ''' </summary>
    Private Sub triangle57_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_5.MouseMoveEvent
        triangle57_5.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' A piece that is exactly at Top 2 fails this test and follows the pointer fully, so 2
            ' is the lowest Top at which free dragging resumes.
            If triangle57_5.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle57_5.Top + 1
                triangle57_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle57_5.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle57_5.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle57_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle57_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same rules, applied to triangle57_6.
    ''' </summary>
    Private Sub triangle57_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_6.MouseMoveEvent
        triangle57_6.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            If triangle57_6.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle57_6.Top + 1
                triangle57_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Checked only after the Top test fails. A single event never applies both edge steps.
            If triangle57_6.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle57_6.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle57_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle57_6.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle55_5, applied to triangle58_1. Edge limits are measured against
    ''' Panel1's top and left edges plus one.
    ''' </summary>
    Private Sub triangle58_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_1.MouseMoveEvent
        triangle58_1.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' Trace from Top 0 with the pointer at (75, 5): the result is (75, 1). The next event,
            ' with Top 1, gives Y 2, and the event after that follows the pointer.
            If triangle58_1.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle58_1.Top + 1
                triangle58_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle58_1.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle58_1.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle58_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle58_1.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same three-way rule, applied to triangle58_2.
    ''' </summary>
    Private Sub triangle58_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_2.MouseMoveEvent
        triangle58_2.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            If triangle58_2.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle58_2.Top + 1
                triangle58_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle58_2.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle58_2.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle58_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Each path writes MouseNewPos before formNewPos is filled in from it, so X and Y on
            ' this path always come from the current event's pointer reading.
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle58_2.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same rules, applied to triangle58_3.
    ''' </summary>
    Private Sub triangle58_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_3.MouseMoveEvent
        triangle58_3.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            If triangle58_3.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle58_3.Top + 1
                triangle58_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Example: Left -1 gives X 0 on this event and X 1 on the next. X reaches 2 on the
            ' third event, after which the free path resumes.
            If triangle58_3.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle58_3.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle58_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle58_3.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle55_5. It shares formNewPos with every other piece; an edge
    ''' nudge starts from its own Top or Left.
    ''' </summary>
    Private Sub triangle58_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_4.MouseMoveEvent
        triangle58_4.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            ' A piece at or above the top edge never reaches the Left test or the Refresh call
            ' during this event.
            If triangle58_4.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle58_4.Top + 1
                triangle58_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            If triangle58_4.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle58_4.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle58_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle58_4.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Last of the drag handlers, applying the same rules to triangle58_5.
    ''' </summary>
    Private Sub triangle58_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_5.MouseMoveEvent
        triangle58_5.BringToFront()
        If Not e.button = 1 Then
            Return
        End If
        If _mouseDown Then
            If triangle58_5.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle58_5.Top + 1
                triangle58_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            ' Example: Top 10, Left 1, pointer at (0, 12) gives (2, 12). The pointer's X of 0 is
            ' not used.
            If triangle58_5.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(MousePosition)
                formNewPos.X = triangle58_5.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle58_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
                Return
            End If
            MouseNewPos = Panel1.PointToClient(MousePosition)
            formNewPos.X = MouseNewPos.X
            formNewPos.Y = MouseNewPos.Y
            triangle58_5.Location = formNewPos
            formPos = formNewPos
            MouseCurrentPos = MouseNewPos
            ' Only the free path repaints. After an edge step, the form is redrawn by the next
            ' free move or by normal painting.
            Me.Refresh()
        End If
    End Sub
End Class
