' Lets the user drag nineteen triangle picture controls with the mouse, giving each control its
' own MouseMove handler with the same body. Each handler first raises its piece to the top of the
' z-order. Only while the event's button value is 1 and the form's _mouseDown flag is set does it
' read the cursor in Panel1 client coordinates and move the piece there. On any axis where the
' piece's Top or Left is at most 1, the piece is not placed at the cursor but pushed one pixel
' inward, so it creeps off that edge over successive events. All handlers write into the same form
' fields (MouseNewPos, formNewPos, formPos, MouseCurrentPos), so these hold whatever the last
' moved piece left in them.
Option Strict On
Option Explicit On
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves triangle58_6 while it is dragged. The piece's top-left corner, not the point that was
    ''' grabbed, is put on the cursor, so the piece jumps on the first move until its corner sits
    ''' under the pointer. Example: a piece at (100, 100) with the cursor at (130, 140) after
    ''' PointToClient gets Location (130, 140).
    ''' </summary>
    Private Sub triangle58_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_6.MouseMoveEvent
        ' BringToFront runs before any button test, so just passing the pointer over the piece
        ' raises it above overlapping controls, even with no button held.
        triangle58_6.BringToFront()

        ' Only a move event whose button value is 1 can drag. Any other value leaves the location
        ' as it is.
        If e.button = 1 Then
            ' _mouseDown is read from the form, not from this event. Both it and the button test
            ' must hold before anything moves.
            If _mouseDown Then
                ' The top test comes first. When the piece is at both edges, this event only
                ' nudges it downward and never reaches the left test. Example:
                ' a piece Top of 1 takes this branch and 2 does not.
                If triangle58_6.Top <= 1 Then
                    ' MousePosition is in screen coordinates. PointToClient turns it into Panel1
                    ' client coordinates, which can be negative or larger than Panel1 once the
                    ' cursor has left the panel.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' Y grows by one from the piece's own Top. Each move event while the test
                    ' holds pushes the piece one pixel down. Example: with the piece at (120, 0)
                    ' and the cursor at (300, 0), the piece goes to (300, 1), and the next such
                    ' event gives (x, 2).
                    formNewPos.Y = triangle58_6.Top + 1
                    ' Assigning Location moves the piece at once. This branch calls no Refresh, so
                    ' only the free-follow branch forces a full repaint.
                    triangle58_6.Location = formNewPos

                    ' formPos and MouseCurrentPos record the placed location and the cursor point.
                    ' Every handler in this class overwrites these same two fields.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached only when the top test failed. It uses the same one-pixel
                    ' margin, against Panel1's left edge.
                    If triangle58_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' This mirrors the top case with the axes swapped. Example: the piece at
                        ' (1, 200) and the cursor at (0, 260) put the piece at (2, 260).
                        formNewPos.X = triangle58_6.Left + 1
                        ' Y still follows the cursor, so the piece can slide along the left edge
                        ' while it is being nudged right.
                        formNewPos.Y = MouseNewPos.Y
                        triangle58_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Neither edge test held, so the piece follows the cursor on both axes. A
                        ' cursor Y of 0 or 1 puts Top at or below 1, and the next event takes the
                        ' top branch instead. Example: with the cursor held at (250, 0),
                        ' successive events give Top 0, then 1, then 2, then 0 again.
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle58_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the form and its child controls immediately after the
                        ' free move. The edge branches skip it.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle59_1 by the same rules as triangle58_6, reading and writing the same shared
    ''' position fields.
    ''' </summary>
    Private Sub triangle59_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_1.MouseMoveEvent
        triangle59_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 still counts as on the edge, while a Top of 2 falls through
                ' to the left test. Example: Top -3 becomes -2 on this event.
                If triangle59_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' This nudge starts from triangle59_1's own Top.
                    formNewPos.Y = triangle59_1.Top + 1
                    triangle59_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Example: a piece at (0, 50) with the cursor at (400, 90) moves to (1, 90),
                    ' and the cursor's X is ignored.
                    If triangle59_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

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
                        ' Only this branch repaints. The edge branches rely on the Location change
                        ' alone.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles moves over triangle59_2. The piece raised, tested and placed is always triangle59_2,
    ''' whatever sender holds.
    ''' </summary>
    Private Sub triangle59_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_2.MouseMoveEvent
        triangle59_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' BringToFront changes only the z-order, so this test sees the location the
                ' previous event left.
                If triangle59_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step builds on the piece's own Top.
                    formNewPos.Y = triangle59_2.Top + 1
                    triangle59_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Left at most 1 also holds for any negative Left. Example: Left -20 becomes
                    ' -19 here, one pixel per event.
                    If triangle59_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = triangle59_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle59_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Example: a piece at (40, 40) with the cursor at (75, 220) fails both
                        ' edge tests, so its Location becomes (75, 220).
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle59_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle59_3. Its three placement branches exclude each other, so each event moves the
    ''' piece at most once.
    ''' </summary>
    Private Sub triangle59_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_3.MouseMoveEvent
        triangle59_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' While the cursor stays above Panel1, Top climbs by only one per event. Example:
                ' Top 0 with the cursor at (60, -15) gives (60, 1).
                If triangle59_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_3.Top + 1
                    triangle59_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle59_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: Left 1, Top 30 and the cursor at (5, 44) give X 2 and Y 44.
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
                        ' Refresh runs after formPos and MouseCurrentPos are updated, so any
                        ' painting it triggers sees the new values.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves triangle59_4 under the cursor while the button test and _mouseDown both hold.
    ''' Otherwise only the raise to the front happens.
    ''' </summary>
    Private Sub triangle59_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_4.MouseMoveEvent
        triangle59_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The top case is tested first, so a piece at (0, 0) goes to (cursor X, 1) and its
                ' Left is not corrected on this event.
                If triangle59_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_4.Top + 1
                    triangle59_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle59_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Left + 1 is taken from the piece before it moves, so the step stays one
                        ' pixel per event however far the cursor travels.
                        formNewPos.X = triangle59_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle59_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' X and Y both come from the same PointToClient result, so they belong to
                        ' one cursor reading.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle59_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles triangle59_5 with the same logic as the other pieces. A change to the drag rules has
    ''' to be made in every handler here to keep the pieces behaving alike.
    ''' </summary>
    Private Sub triangle59_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_5.MouseMoveEvent
        triangle59_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 1 with the cursor at (210, 300) puts the piece at (210, 2). The
                ' cursor's Y of 300 is not used until a later event.
                If triangle59_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_5.Top + 1
                    triangle59_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This test is reached only with Top at least 2.
                    If triangle59_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = triangle59_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle59_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        ' Example: the cursor at (1, 80) lands the piece at Left 1, so the next
                        ' event takes the left branch and gives (2, y).
                        formNewPos.Y = MouseNewPos.Y
                        triangle59_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle59_6, with the edge checks tied to this piece's own Top and Left.
    ''' </summary>
    Private Sub triangle59_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_6.MouseMoveEvent
        triangle59_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Only this piece's own Top is checked, never Panel1's size, so the bottom and
                ' right edges get no such nudge.
                If triangle59_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_6.Top + 1
                    triangle59_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Example: Top 12, Left 0 and the cursor at (90, 70) fail the top test and
                    ' pass this one, so the piece goes to (1, 70).
                    If triangle59_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' The X nudge starts from the piece's own Left.
                        formNewPos.X = triangle59_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle59_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' formNewPos is reused by every handler. Each branch sets both its X and Y
                        ' before use, so nothing from an earlier piece carries over.
                        triangle59_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_1 within Panel1's client coordinate space.
    ''' </summary>
    Private Sub triangle60_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_1.MouseMoveEvent
        triangle60_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Top and Left are read fresh on each event, so a piece moved by other code is
                ' judged from its new place.
                If triangle60_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_1.Top + 1
                    triangle60_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle60_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: Left -2, Top 15 and the cursor at (30, 60) give (-1, 60).
                        formNewPos.X = triangle60_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle60_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle60_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Repaints only after a move that followed the cursor on both axes.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_2 under the shared drag rules.
    ''' </summary>
    Private Sub triangle60_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_2.MouseMoveEvent
        triangle60_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 0 and the cursor at (-8, 5) give (-8, 1). X is taken from the
                ' cursor even when the cursor is left of Panel1.
                If triangle60_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_2.Top + 1
                    triangle60_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle60_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' On the next event after the example above, Top is 1, so the top branch
                        ' applies again. The left nudge only starts once Top reaches 2.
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
                        ' The form repaint covers all pieces, not only triangle60_2.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_3.
    ''' </summary>
    Private Sub triangle60_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_3.MouseMoveEvent
        triangle60_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' A piece touching both edges is pushed down first and pushed right only after its
                ' Top passes 1.
                If triangle60_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_3.Top + 1
                    triangle60_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle60_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' The nudge ignores the cursor's X entirely, so dragging left at the edge
                        ' does not move the piece further left.
                        formNewPos.X = triangle60_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle60_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: the cursor at (500, 350) gives Location (500, 350), with no
                        ' clamp to Panel1's width or height.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle60_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_4 under the shared rules.
    ''' </summary>
    Private Sub triangle60_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_4.MouseMoveEvent
        triangle60_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 1 with the cursor at (15, 15) gives (15, 2), then the next event
                ' follows the cursor to (15, 15).
                If triangle60_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_4.Top + 1
                    triangle60_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle60_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: Left 0 and the cursor at (0, 0) with Top 5 give (1, 0). The
                        ' following event then takes the top branch.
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
                        ' Refresh comes last, after both shared fields hold the new values.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_5.
    ''' </summary>
    Private Sub triangle60_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_5.MouseMoveEvent
        triangle60_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The threshold is inclusive: Top values 1, 0 and below all take this branch.
                If triangle60_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_5.Top + 1
                    triangle60_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle60_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' The new X depends only on the piece, so repeated events at Left 1 give 2
                        ' and then leave the edge branch.
                        formNewPos.X = triangle60_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle60_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        ' Both axes are taken as-is from the cursor, so the move can place the
                        ' piece anywhere, including at negative coordinates.
                        formNewPos.Y = MouseNewPos.Y
                        triangle60_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle60_6.
    ''' </summary>
    Private Sub triangle60_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_6.MouseMoveEvent
        triangle60_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top -1 and the cursor at (44, -30) give (44, 0), then (x, 1), then (x,
                ' 2).
                If triangle60_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_6.Top + 1
                    triangle60_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle60_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: Top 8, Left 1 and the cursor at (9, 9) give (2, 9).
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
                        ' Only a free move reaches this repaint.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_1 by the same three-branch placement.
    ''' </summary>
    Private Sub triangle61_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_1.MouseMoveEvent
        triangle61_1.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' When this holds, the left test below is not evaluated on this event.
                If triangle61_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_1.Top + 1
                    triangle61_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle61_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' The X nudge happens only when Top is above 1.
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
                        ' The form is repainted after the piece reaches the cursor.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_2.
    ''' </summary>
    Private Sub triangle61_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_2.MouseMoveEvent
        triangle61_2.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 0 and the cursor at (120, 400) give (120, 1), not (120, 400).
                If triangle61_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_2.Top + 1
                    triangle61_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle61_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: Left 1, Top 90 and the cursor at (300, 95) give (2, 95).
                        formNewPos.X = triangle61_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle61_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle61_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Repaints the form and its controls after the free move.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_3.
    ''' </summary>
    Private Sub triangle61_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_3.MouseMoveEvent
        triangle61_3.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The cursor is read inside each branch, after the edge test, so the test itself
                ' does not depend on the cursor.
                If triangle61_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_3.Top + 1
                    triangle61_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle61_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' The step is always exactly one pixel, whether Left was 1 or far
                        ' negative.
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
                        ' Repaints only after a move to the cursor.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_4.
    ''' </summary>
    Private Sub triangle61_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_4.MouseMoveEvent
        triangle61_4.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 1 and Left 0 give (cursor X, 2). The Left of 0 is left as the
                ' cursor's X places it.
                If triangle61_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_4.Top + 1
                    triangle61_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle61_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: Left -5 and the cursor at (70, 20) give (-4, 20).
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
                        ' Repaints after the move on both axes.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_5.
    ''' </summary>
    Private Sub triangle61_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_5.MouseMoveEvent
        triangle61_5.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' The top edge takes priority over the left edge.
                If triangle61_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_5.Top + 1
                    triangle61_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle61_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Y follows the cursor, and X steps one pixel right.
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
                        ' Repaints after the free move.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle61_6, the last of the handlers, with the same rules and shared fields as the
    ''' rest.
    ''' </summary>
    Private Sub triangle61_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_6.MouseMoveEvent
        triangle61_6.BringToFront()

        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top 0 and the cursor at (10, 10) give (10, 1). The next event then
                ' follows the cursor to (10, 10).
                If triangle61_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_6.Top + 1
                    triangle61_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle61_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        ' Example: Left 1, Top 40 and the cursor at (0, 50) give (2, 50).
                        formNewPos.X = triangle61_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle61_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle61_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Repaints the form after the free move, as in each other handler.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub
End Class
