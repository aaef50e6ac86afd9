' Lets the user drag each of nineteen picture controls around Panel1 with the mouse, with one
' MouseMoveEvent handler per control, and every handler follows the same steps. Each handler first
' raises its control above its siblings. Then, while the reported button is 1 and the shared
' _mouseDown flag is True, it converts the screen cursor position into Panel1 coordinates and
' places the control's top-left corner there. Near Panel1's top or left edge, the control is
' instead pushed inward by one pixel per event along that axis, while the other axis still follows
' the cursor. Every move records the new location in formPos and the cursor point in
' MouseCurrentPos. These fields are shared by all the handlers, so they describe whichever control
' moved last.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    '___________________________________________________________________________déplace la figure avec la souris________________________________________________________________________

    Private Sub triangle5_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_1.MouseMoveEvent
        ' BringToFront runs on every mouse move over the piece, before the button and _mouseDown
        ' tests. Just passing the cursor over a piece therefore lifts it above the other controls
        ' that share its parent. A piece being dragged also stays above them while it moves.
        triangle5_1.BringToFront()
        ' Only a button value of exactly 1 leads to a drag. In the ActiveX mouse convention that
        ' value is the left button alone. Moving with the right button, or with left and right
        ' held together (value 3), leaves the piece where it is.
        If e.button = 1 Then
            ' These handlers only read _mouseDown and never set it. It must already be True, so a
            ' button-1 move without it does nothing beyond the BringToFront above.
            If _mouseDown Then
                ' The top edge is tested first. A piece in the top-left corner is therefore only
                ' pushed down, and its X keeps following the cursor. The test allows one pixel of
                ' slack: a Top of 1 already counts as being at the edge.
                If triangle5_1.Top <= 1 Then
                    ' The cursor is read from MousePosition, in screen coordinates, and not from
                    ' the event's own arguments. PointToClient turns that point into Panel1's
                    ' client coordinates. Location is measured from the piece's parent, so the
                    ' piece lands at the cursor only when that parent is Panel1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X copies the cursor, so along the top edge the piece still slides left and
                    ' right, even past Panel1's right side. No right or bottom limit is tested
                    ' anywhere in these handlers.
                    formNewPos.X = MouseNewPos.X
                    ' Y grows from this piece's own Top, not from the cursor. Example: if the piece
                    ' is at (250, 0) and the cursor is now at (300, 0), the piece goes to (300, 1).
                    ' Each further event at the edge adds one more pixel, and the cursor's Y is
                    ' ignored until the piece leaves the edge.
                    formNewPos.Y = triangle5_1.Top + 1
                    ' Because the new Y is Top + 1, a piece that ended up above the panel climbs
                    ' back slowly. With Top at -40 it goes to -39, then -38, and so on, one pixel
                    ' per event. Once Top reaches 2, the next event takes one of the other
                    ' branches.
                    triangle5_1.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated in all three branches, so after any
                    ' move they hold this piece's new location and the cursor point just used.
                    ' Because they are shared, the next piece that moves overwrites them.
                    formPos = formNewPos
                    ' MouseCurrentPos keeps the point in Panel1 coordinates, as converted above,
                    ' and not the screen point from MousePosition.
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached only when the piece is not at the top edge. The same
                    ' one-pixel slack applies, now against Panel1's left edge.
                    If triangle5_1.Left <= 1 Then
                        ' A piece grabbed at the top-left corner first goes through the top
                        ' branch. From (0, 0) with the cursor at (0, 5), it moves to (0, 1) and
                        ' then to (0, 2). Once Top is 2, this branch sets it to (1, 5).
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' This mirrors the top edge. Example: with the piece at (1, 180) and the
                        ' cursor at (0, 200), the piece goes to (2, 200).
                        formNewPos.X = triangle5_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        ' Location is set once with both coordinates, so the piece moves in one
                        ' step instead of shifting along one axis and then the other.
                        triangle5_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' This branch is taken only when Top and Left are both 2 or more. Nothing
                        ' here keeps the piece inside Panel1. For example, a cursor at (160, -20)
                        ' puts the piece at (160, -20), and the next event takes the top branch
                        ' and moves it to (cursor X, -19).
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        ' MousePosition, converted to Panel1's coordinates, is copied straight into the
                        ' piece's Location. No offset between the cursor and the point where the
                        ' piece was grabbed is kept.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_1.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh invalidates the whole form and its child controls and repaints
                        ' them at once. The two edge branches above end without calling it, so
                        ' only free moves force this immediate repaint.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as the handler for triangle5_1, applied to triangle5_2. The tests are
    ''' checked in the order top edge, left edge, free, and the first one that holds decides the
    ''' move. At (1, 1) the top test wins, so a cursor at (90, 60) gives (90, 2), not (2, 60).
    ''' </summary>
    Private Sub triangle5_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_2.MouseMoveEvent
        triangle5_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle5_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_2.Top + 1
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With Top at 2 or more, a Left of 1 or less, including a negative Left,
                    ' pushes the piece right by one. At (-10, 50) with the cursor at (30, 70),
                    ' triangle5_2 goes to (-9, 70).
                    If triangle5_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle5_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_2.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves triangle5_3 by the same three-way rule. Top and Left are read again on each event, so
    ''' a single drag can switch branches from one event to the next as the piece nears or leaves an
    ''' edge.
    ''' </summary>
    Private Sub triangle5_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_3.MouseMoveEvent
        triangle5_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle5_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' As in every handler, the one-pixel push starts from the piece's own Top.
                    formNewPos.Y = triangle5_3.Top + 1
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle5_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle5_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' For example, a cursor at screen point (500, 400), with Panel1's client
                        ' origin on screen at (200, 150), gives MouseNewPos (300, 250). The
                        ' piece's top-left corner is then set to exactly that point.
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_3.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle5_4. How fast a piece leaves an edge depends on how
    ''' many move events arrive, not on how far the cursor travels. A piece at Top -8 needs ten
    ''' events to reach Top 2, whatever the cursor's Y is.
    ''' </summary>
    Private Sub triangle5_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_4.MouseMoveEvent
        triangle5_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle5_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_4.Top + 1
                    ' Only Y is held at the top edge. X is taken from the cursor even when that
                    ' places the piece partly beyond Panel1's right side.
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle5_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle5_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_4.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle5_5. formNewPos is shared by all the handlers, but
    ''' both its X and Y are written in every branch before Location is set. Nothing from another
    ''' piece's last move carries over through it.
    ''' </summary>
    Private Sub triangle5_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_5.MouseMoveEvent
        triangle5_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle5_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_5.Top + 1
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' If the cursor stays at X 0 while triangle5_5 sits at Left 1, the events
                    ' cycle. This branch moves it to Left 2, the next event takes the free branch
                    ' and puts it back at 0, and the one after that pushes it to 1.
                    If triangle5_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle5_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_5.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle5_6. _mouseDown is a single flag for every piece, so
    ''' this handler cannot tell whether the press began on triangle5_6 or somewhere else. It moves
    ''' the piece whenever the flag is True and button 1 is reported.
    ''' </summary>
    Private Sub triangle5_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_6.MouseMoveEvent
        triangle5_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle5_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_6.Top + 1
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle5_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle5_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle5_6.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the whole form and all of its child controls, not only
                        ' triangle5_6 or Panel1. It does this on every event that goes through
                        ' this branch.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle6_1 with the same rule. The sender argument is not consulted, and every line
    ''' names triangle6_1 directly. A new piece therefore needs its own handler with its name put
    ''' into each of these lines.
    ''' </summary>
    Private Sub triangle6_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_1.MouseMoveEvent
        triangle6_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle6_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_1.Top + 1
                    triangle6_1.Location = formNewPos
                    ' formPos gets the same point just given to Location, so it records
                    ' triangle6_1's top-left corner. In this branch that corner also equals the
                    ' cursor point stored next.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle6_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle6_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_1.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle6_2 with the same rule. A free move that lands exactly on the edge is picked
    ''' up by the edge branch on the next event. A cursor at (80, 1) puts the piece at (80, 1), and
    ''' the next event sets Y to 2 whatever the cursor's Y is.
    ''' </summary>
    Private Sub triangle6_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_2.MouseMoveEvent
        triangle6_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is the piece's upper side in its parent's coordinates. The piece's height
                ' plays no part in this test.
                If triangle6_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_2.Top + 1
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle6_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle6_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_2.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle6_3. The top branch drops the cursor's Y entirely.
    ''' With Top at 0 and the cursor at (120, 300), the piece goes to (120, 1).
    ''' </summary>
    Private Sub triangle6_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_3.MouseMoveEvent
        triangle6_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle6_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_3.Top + 1
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle6_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle6_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_3.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle6_4. Each event places the piece once. In the free
    ''' branch one event can move it as far as the cursor travelled since the last event, while an
    ''' edge branch moves one axis by exactly one pixel.
    ''' </summary>
    Private Sub triangle6_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_4.MouseMoveEvent
        triangle6_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle6_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_4.Top + 1
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached with Top at 2 or more. A Left of exactly 1 still counts as
                    ' being at the edge and becomes 2.
                    If triangle6_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle6_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_4.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle6_5. BringToFront is called even when nothing is being
    ''' dragged. Hovering over triangle6_5 therefore changes the stacking of the pieces without
    ''' moving any of them.
    ''' </summary>
    Private Sub triangle6_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_5.MouseMoveEvent
        triangle6_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle6_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_5.Top + 1
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle6_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle6_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Both coordinates come from the cursor here. With the cursor at (210, 95)
                        ' in Panel1 coordinates, triangle6_5's top-left corner goes to (210, 95).
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_5.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle6_6. The three branches differ only in which
    ''' coordinate comes from the piece itself: Y in the top branch, X in the left branch, and
    ''' neither in the free branch.
    ''' </summary>
    Private Sub triangle6_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_6.MouseMoveEvent
        triangle6_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle6_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_6.Top + 1
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle6_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle6_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle6_6.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle7_1. A button value other than 1, such as 2, ends the
    ''' handler right after BringToFront, and no position is read.
    ''' </summary>
    Private Sub triangle7_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_1.MouseMoveEvent
        triangle7_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' With triangle7_1 at (0, 0) the top test wins. The piece first moves down, and
                ' only once Top is 2 does the left branch push it right.
                If triangle7_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_1.Top + 1
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle7_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle7_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_1.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle7_2. MouseCurrentPos is set after Location and formPos
    ''' in every branch, so when the handler ends all three describe the same move.
    ''' </summary>
    Private Sub triangle7_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_2.MouseMoveEvent
        triangle7_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle7_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_2.Top + 1
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle7_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The new X starts from the piece's own Left, so the cursor's X is ignored
                        ' here. At (0, 140) with the cursor at (300, 150), triangle7_2 goes to (1,
                        ' 150). It reaches the cursor's X only after Left is 2 and the free branch
                        ' takes over.
                        formNewPos.X = triangle7_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_2.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle7_3. The edge tests compare against 1, so the free
    ''' branch is taken only once Top and Left are both at least 2. A free move can still place the
    ''' piece at 0, and the next event then treats it as being at the edge.
    ''' </summary>
    Private Sub triangle7_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_3.MouseMoveEvent
        triangle7_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle7_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_3.Top + 1
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle7_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle7_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_3.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub triangle7_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_4.MouseMoveEvent
        triangle7_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle7_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With Top at -3 and the cursor at (60, 200), triangle7_4 goes to (60, -2).
                    ' The cursor's Y of 200 has no effect until Top reaches 2.
                    formNewPos.Y = triangle7_4.Top + 1
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle7_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle7_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_4.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle7_5. Nothing in these handlers resets _mouseDown, so
    ''' moving continues for as long as the flag stays True and button 1 is reported.
    ''' </summary>
    Private Sub triangle7_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_5.MouseMoveEvent
        triangle7_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle7_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_5.Top + 1
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle7_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle7_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' MousePosition gives the cursor's position at the moment this line runs,
                        ' and that is the point used for the move.
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_5.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle7_6, with the same top, left and free branches in the
    ''' same order.
    ''' </summary>
    Private Sub triangle7_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_6.MouseMoveEvent
        triangle7_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle7_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_6.Top + 1
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' A piece far to the left, at Left -25, is pushed right one pixel per event,
                    ' to -24, then -23, and so on. Meanwhile its Y keeps following the cursor.
                    If triangle7_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle7_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle7_6.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle8_1. As in each handler, the branch is chosen from
    ''' this piece's own Top and Left, never from the cursor's position.
    ''' </summary>
    Private Sub triangle8_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_1.MouseMoveEvent
        triangle8_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle8_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_1.Top + 1
                    triangle8_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)                                      'nouvelle position de la souris
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_1.Location = formNewPos                                'nouvelle position du formulaire
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' After this Refresh, the form and its children are repainted with
                        ' triangle8_1 at its new place. The edge branches above end without it.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

End Class
