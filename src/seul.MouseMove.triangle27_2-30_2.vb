' Drags pieces with the mouse: each of the nineteen pieces triangle27_2 to triangle30_2 has its
' own MouseMoveEvent handler, and all nineteen share one body. Every event first raises the piece.
' Then, when the button value is 1 and the _mouseDown flag is True, the pointer's screen position
' is converted into Panel1 client coordinates and becomes the piece's new Location. A piece with
' Top at 1 or less has its Y stepped by one pixel instead. Failing that, a piece with Left at 1 or
' less has its X stepped by one. All handlers write the same variables, and none of them sets
' _mouseDown.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only e.button is read from the event arguments. The position comes from MousePosition, which
    ''' gives the pointer's screen location at the moment the handler runs.
    ''' </summary>
    Private Sub triangle27_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_2.MouseMoveEvent
        ' Raising the piece happens before any button test, so moving the pointer over it with no
        ' button held still puts it above any siblings it overlaps.
        triangle27_2.BringToFront()
        ' This tests for exact equality with 1, not for a set bit, so an event with any other
        ' button value leaves the piece where it is.
        If e.button = 1 Then
            ' This handler only reads _mouseDown. If the flag is False, the piece stays put even
            ' when the button value is 1.
            If _mouseDown Then
                ' The limit is Panel1's top edge, with a 1-pixel margin: the piece is held
                ' here once its Top is 1 or less.
                If (triangle27_2.Top <= 1) Then
                    ' PointToClient turns the screen point into Panel1's client coordinates. For
                    ' example, with Panel1's client origin at screen (100, 80) and the pointer at
                    ' (500, 81), MouseNewPos becomes (400, 1).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Continuing that example with Top at 0, the new Location is (400, 1). X
                    ' follows the pointer, and MouseNewPos.Y is not used in this branch.
                    formNewPos.X = MouseNewPos.X
                    ' Here Y does not follow the pointer; it grows by one pixel per move event
                    ' from the piece's own Top. With Top at 0, two events give 1 and 2, so the piece
                    ' creeps downward until the test above fails.
                    formNewPos.Y = triangle27_2.Top + 1
                    ' Location takes a Point value, so later writes to formNewPos do not move the
                    ' piece until it is assigned again.
                    triangle27_2.Location = formNewPos
                    ' Every handler writes formPos and MouseCurrentPos. After this event they hold
                    ' this piece's placement and pointer point.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached only when the top test failed. The same 1-pixel margin
                    ' applies on the left: the piece is held at Left 1
                    ' or less.
                    If (triangle27_2.Left <= 1) Then
                        ' This branch is reached with Top at 2 or more and Left at 1 or less. For
                        ' example, Left -5 with the pointer at Panel1 Y 150 gives Location (-4,
                        ' 150).
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X advances one pixel per event from the piece's own Left, while Y
                        ' follows the pointer.
                        formNewPos.X = triangle27_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        ' Y comes from MouseNewPos.Y, so vertical pointer movement is followed in
                        ' full while the piece is eased right one pixel per event.
                        triangle27_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' In free movement the pointer's point, converted to its parent's coordinate
                        ' space, is assigned to Location, so the piece's top-left corner goes to
                        ' the pointer.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The edge tests look at where the previous event left the piece, not at
                        ' this new point. A pointer at Panel1 point (-20, 60) puts the piece at
                        ' (-20, 60). The next event then finds Left -20 and switches to the
                        ' left-edge branch.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh is the form's own, so it repaints the form and its children at
                        ' once. The two edge branches leave repainting to the invalidation that
                        ' follows the Location change.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The body is the same as the triangle27_2 handler with triangle27_3 in every place. A change
    ''' to the drag rule has to be repeated in each of the nineteen handlers.
    ''' </summary>
    Private Sub triangle27_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_3.MouseMoveEvent
        triangle27_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is checked before Left. So a piece in the corner, with Top 0 and Left 0,
                ' takes this branch: Y steps to 1 and X jumps to the pointer's X, with no
                ' one-pixel step on X.
                If (triangle27_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Starting from Top -30, each qualifying event adds one (-29, -28 and so on).
                    ' It takes 32 events to reach Top 2, after which the pointer controls Y again.
                    formNewPos.Y = triangle27_3.Top + 1
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Left is tested only once Top has reached 2 or more. A piece past both edges
                    ' first has its Top brought up to 2, and only then is its Left walked up.
                    If (triangle27_3.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left is read back from the control itself, so the step builds on where
                        ' the piece actually is, however far away the pointer has gone.
                        formNewPos.X = triangle27_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' No grab offset is kept. Where the piece's parent is Panel1, a piece
                        ' picked up 30 pixels right of its corner shifts 30 pixels left on its
                        ' first move.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' This forced full-form repaint happens only in this branch. Moves near
                        ' the top or left edge skip it.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same drag rule as triangle27_2. Near the top or left edge, the one-pixel step
    ''' builds on this piece's own Location.
    ''' </summary>
    Private Sub triangle27_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_4.MouseMoveEvent
        triangle27_4.BringToFront()
        ' When this test or the _mouseDown test fails, everything after the raise is skipped.
        ' formPos and MouseCurrentPos then keep the values from the last move of any piece.
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle27_4.Top <= 1) Then
                    ' MouseNewPos is assigned at the start of each branch before it is read, so no
                    ' branch uses a point left over from another piece's handler.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 is based on the control's current Top, not on formNewPos.Y, which
                    ' any other piece's handler may have overwritten since this piece last moved.
                    formNewPos.Y = triangle27_4.Top + 1
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle27_4.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left 1, Top 40 and the pointer at Panel1 (300, 40) give
                        ' Location (2, 40). On the next event Left is 2, so the free branch moves
                        ' the piece to the pointer in one jump.
                        formNewPos.X = triangle27_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' The free branch sets both coordinates from the pointer. How far the
                        ' piece moves per event depends only on how far the pointer moved, with no
                        ' smoothing.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle27_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_5.MouseMoveEvent
        triangle27_5.BringToFront()
        ' Because the test needs exactly 1, a drag that starts with this button holds the piece
        ' only while the reported value stays 1.
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle27_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This branch runs only with Top at 1 or less, so the largest Y it can set is
                    ' 2. That is one pixel past the threshold, which hands the next event to the
                    ' other branches.
                    formNewPos.Y = triangle27_5.Top + 1
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle27_5.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' With Left at -1, the piece's new X is 0. With Left at 1 it is 2, and
                        ' that one ends the left-edge stepping.
                        formNewPos.X = triangle27_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' A pointer above or left of Panel1 gives negative client coordinates.
                        ' These pass straight into Location here.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The repaint comes after formPos and MouseCurrentPos are updated, so
                        ' anything drawn during Refresh that reads them sees this event's values.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle27_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_6.MouseMoveEvent
        triangle27_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 still counts as at the edge: Top 1 gives Y 2, while Top 2
                ' leaves this branch.
                If (triangle27_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_6.Top + 1
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle27_6.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle27_6.Left + 1
                        ' Example: with the pointer 15 pixels above Panel1's client area, this
                        ' branch sets Y to -15. The next event then finds Top -15 and hands Y to
                        ' the top-edge branch.
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        ' In this branch MouseNewPos and formNewPos end up equal. formNewPos still
                        ' carries the values into Location, so both shared variables agree
                        ' afterwards.
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same drag rule as triangle27_2. The margin is 1 pixel, so the piece is held
    ''' at Top 1 or less.
    ''' </summary>
    Private Sub triangle28_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_1.MouseMoveEvent
        triangle28_1.BringToFront()
        ' The button test comes after BringToFront, so a hover alone can change which piece sits
        ' on top before any drag starts.
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle28_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X stays under the pointer in the top-edge branch, so the piece can still
                    ' slide sideways along the top while Y is nudged down.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_1.Top + 1
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle28_1.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X grows by exactly one per event regardless of pointer speed. From Left
                        ' -40 it takes 42 events to reach 2.
                        formNewPos.X = triangle28_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Called on every free move event, this repaints the whole form once per
                        ' event while the drag lasts.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle28_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_2.MouseMoveEvent
        triangle28_2.BringToFront()
        If e.button = 1 Then
            ' _mouseDown is one flag for all pieces. While it is True, a move event on any piece
            ' with button value 1 moves that piece.
            If _mouseDown Then
                If (triangle28_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 with the pointer at Panel1 (120, 300) gives (120, 2).
                    ' MouseNewPos.Y, 300, does not count until the next event.
                    formNewPos.Y = triangle28_2.Top + 1
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle28_2.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle28_2.Left + 1
                        ' The pointer's Y is taken as is, so dragging up past the top in this
                        ' branch can leave Top negative. The top-edge branch then takes over on
                        ' the following event.
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_2.Location = formNewPos
                        formPos = formNewPos
                        ' MouseCurrentPos gets the converted Panel1 point, not the screen point,
                        ' so it shares coordinates with formPos.
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle28_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_3.MouseMoveEvent
        ' Raising the piece before changing its Location means it is already above its siblings
        ' when drawn at the new place.
        triangle28_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test uses the piece's position from before this event, so the branch is
                ' chosen by where the piece is, not where the pointer is now.
                If (triangle28_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_3.Top + 1
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle28_3.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left 0 with the pointer at (250, 90) gives (1, 90). The next
                        ' event, with Left 1, still steps to (2, y), and only the event after that
                        ' follows the pointer.
                        formNewPos.X = triangle28_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The edge branches have no Refresh, so a maintainer adding drawing that
                        ' depends on the position should check all three branches.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle28_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_4.MouseMoveEvent
        triangle28_4.BringToFront()
        ' The button test stays outside the _mouseDown test, so both conditions must hold on every
        ' single event, not just when the drag starts.
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle28_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is the only coordinate that does not follow the pointer here. Top 0 gives
                    ' 1 and Top -3 gives -2, each from the control's own Top.
                    formNewPos.Y = triangle28_4.Top + 1
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle28_4.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The left-edge branch is the mirror of the top-edge branch: it steps X
                        ' and lets Y follow the pointer.
                        formNewPos.X = triangle28_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' Assigning Location sets Left and Top together. Both edge tests on the
                        ' next event read this combined result.
                        triangle28_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle28_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_5.MouseMoveEvent
        triangle28_5.BringToFront()
        ' If the test fails, the nested branches never run, and the piece keeps the Location it
        ' had before this event.
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle28_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 is Integer arithmetic on a value of 1 or less, so it stays within
                    ' range. Top -100 gives -99.
                    formNewPos.Y = triangle28_5.Top + 1
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle28_5.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The two edge branches never both run on one event. At most one
                        ' coordinate is stepped per event, and Top takes priority.
                        formNewPos.X = triangle28_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh is the form's method, not the piece's, so every control on the
                        ' form repaints on each free move of this piece.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same drag rule as triangle27_2. The pointer's coordinates in Panel1 go straight into
    ''' Location in the free branch.
    ''' </summary>
    Private Sub triangle28_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_6.MouseMoveEvent
        triangle28_6.BringToFront()
        If e.button = 1 Then
            ' With _mouseDown True and the button value 1, exactly one of the three branches runs,
            ' chosen first by Top and then by Left.
            If _mouseDown Then
                If (triangle28_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step repeats on each event, so how fast a piece leaves the top
                    ' edge depends on how many move events arrive.
                    formNewPos.Y = triangle28_6.Top + 1
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle28_6.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left -2 and pointer Y 75 give Location (-1, 75). The piece is
                        ' still in this branch on the next two events before Left reaches 2.
                        formNewPos.X = triangle28_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same drag rule as triangle27_2. The shared fields are overwritten here.
    ''' </summary>
    Private Sub triangle29_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_1.MouseMoveEvent
        triangle29_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A piece resting with Top 0 and Left 0 reaches the free branch only after Top has
                ' been stepped to 2, which takes two events.
                If (triangle29_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' MouseNewPos is still computed here, and MouseCurrentPos records the full
                    ' pointer point even though only its X reached Location.
                    formNewPos.Y = triangle29_1.Top + 1
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle29_1.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' This branch runs only when Top is already above 1. A piece past both
                        ' edges has its vertical position sorted out first.
                        formNewPos.X = triangle29_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' With the pointer at Panel1 (210, 130), the Location becomes (210, 130).
                        ' The piece's later edge tests start from that point.
                        triangle29_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle29_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_2.MouseMoveEvent
        triangle29_2.BringToFront()
        If e.button = 1 Then
            ' _mouseDown and the button value are checked separately, so either one alone being
            ' wrong blocks the move.
            If _mouseDown Then
                If (triangle29_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: pointer at Panel1 (55, -10) with Top 1 gives (55, 2). The piece
                    ' drops below the top edge while the pointer is above it.
                    formNewPos.Y = triangle29_2.Top + 1
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle29_2.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' From Left 0 with the pointer at Panel1 Y 180, the Location becomes (1,
                        ' 180), then (2, y) on the following event.
                        formNewPos.X = triangle29_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh runs after the Location and shared variables are set, so the
                        ' repaint shows the piece at its new place.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle29_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_3.MouseMoveEvent
        triangle29_3.BringToFront()
        If e.button = 1 Then
            ' Nested If blocks here behave like AndAlso: _mouseDown is read only after the button
            ' test passes.
            If _mouseDown Then
                If (triangle29_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 reads the piece's live Top, so a piece moved by other code between
                    ' events still steps from where it really is.
                    formNewPos.Y = triangle29_3.Top + 1
                    triangle29_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle29_3.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left 1 and Top 50 with the pointer at (10, 50) give (2, 50).
                        ' The next event moves the piece straight to the pointer.
                        formNewPos.X = triangle29_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The top-edge and left-edge branches skip this call, so near those edges
                        ' the piece repaints through the ordinary invalidation of its move.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle29_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_4.MouseMoveEvent
        triangle29_4.BringToFront()
        If e.button = 1 Then
            ' A move event with the button value 1 while _mouseDown is False does nothing apart
            ' from the raise above.
            If _mouseDown Then
                If (triangle29_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Only pieces already at Top 1 or less take this path, so the step can raise
                    ' Top to 2 at most.
                    formNewPos.Y = triangle29_4.Top + 1
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle29_4.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left is stepped from the piece's own value while the pointer controls Y,
                        ' so the piece climbs or falls with the pointer as it eases right.
                        formNewPos.X = triangle29_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Each free-branch event forces a repaint, so the number of repaints
                        ' during a drag equals the number of free-branch move events.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same drag rule as triangle27_2. The edge tests compare this piece's Top and Left
    ''' with Panel1's top and left edges.
    ''' </summary>
    Private Sub triangle29_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_5.MouseMoveEvent
        triangle29_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of 1, not only 0 or less, selects this branch, so a piece placed with Top
                ' 1 is nudged once to 2 before it follows the pointer.
                If (triangle29_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_5.Top + 1
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle29_5.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left -7 and pointer Y 20 give (-6, 20). It takes nine events to
                        ' reach Left 2 and leave this branch.
                        formNewPos.X = triangle29_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' The Panel1 client point goes into Location, which is read in the
                        ' coordinates of the piece's parent. That parent decides where the piece
                        ' appears.
                        triangle29_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle29_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_6.MouseMoveEvent
        triangle29_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The edge branch is chosen from the piece's position before the move, so one
                ' event can carry it past an edge, and the correction starts on the next.
                If (triangle29_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top -1 gives 0, Top 0 gives 1 and Top 1 gives 2. That is three events from
                    ' Top -1 to the free branch.
                    formNewPos.Y = triangle29_6.Top + 1
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle29_6.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Y is copied from the pointer without any limit, so a pointer far below
                        ' Panel1 can give this piece a large Y in this branch.
                        formNewPos.X = triangle29_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' This Refresh covers the whole form, including pieces that did not move,
                        ' because it is the form's own method.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle30_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_1.MouseMoveEvent
        triangle30_1.BringToFront()
        If e.button = 1 Then
            ' Nothing in the handler clears _mouseDown, so the piece keeps following move events
            ' for as long as the flag stays True.
            If _mouseDown Then
                If (triangle30_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: with the pointer at Panel1 (90, 400) and Top 0, the Location
                    ' becomes (90, 1). The pointer's Y of 400 does not count until Top passes 1.
                    formNewPos.Y = triangle30_1.Top + 1
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle30_1.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left + 1 builds on the piece's live Left, not on formPos.X, which the
                        ' handlers for the other pieces also write.
                        formNewPos.X = triangle30_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Only the free branch calls Refresh, so a maintainer who needs a redraw
                        ' after edge moves must add one to both edge branches.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same drag rule as triangle27_2. This is the last piece in the set.
    ''' </summary>
    Private Sub triangle30_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_2.MouseMoveEvent
        triangle30_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The Top test runs first, so a piece with Top 1 and Left -50 steps Y to 2 here
                ' while X jumps to the pointer, and the -50 is not stepped.
                If (triangle30_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This step never goes past 2, since it runs only when Top is 1 or less.
                    formNewPos.Y = triangle30_2.Top + 1
                    triangle30_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If (triangle30_2.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left 1 with the pointer at Panel1 (400, 260) gives (2, 260). On
                        ' the next event the free branch sends the piece to the pointer.
                        formNewPos.X = triangle30_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The forced repaint closes the free branch. formPos and MouseCurrentPos
                        ' have already been set to this piece's last values.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
End Class
