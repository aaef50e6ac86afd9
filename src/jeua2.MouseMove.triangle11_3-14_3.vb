' Drag handlers for nineteen TransPicture pieces on the form, one handler per piece, all written
' to the same pattern. On every move event a handler first raises its piece above its siblings.
' When the left button alone is reported and _mouseDown is True, it then moves the piece to the
' pointer's position converted into Panel1 coordinates. A piece whose Top or Left is at most 1 is
' not placed freely on that axis: it is stepped one pixel inward per event, and Top is checked
' before Left. All handlers write the same shared fields MouseNewPos, formNewPos, formPos and
' MouseCurrentPos, so those fields hold whatever the most recently moved piece left in them.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Drags triangle11_3. The three branches are tried in order, so a piece with both Top and Left
    ''' at most 1 takes only the top branch. Example: Top 0, Left 0 and pointer (-10, 5) give (-10,
    ''' 1), because Left is not held inward in that branch.
    ''' </summary>
    Private Sub triangle11_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_3.MouseMoveEvent
        ' BringToFront runs before any button check, so merely moving over the piece with no
        ' button pressed lifts it above overlapping pieces.
        triangle11_3.BringToFront()
        ' The ActiveX event reports buttons as a bit mask (1 left, 2 right, 4 middle), and the
        ' test is for exactly 1. Holding left and right together gives 3, and nothing moves.
        If e.button = 1 Then
            ' _mouseDown is a form-level flag, not part of the event arguments, so a move with the
            ' left button reported still does nothing unless the flag is True.
            If _mouseDown = True Then
                ' Top <= 1 covers 0, 1 and any negative Top. Each event adds only one pixel, so a
                ' piece at Top -3 needs five events (-2, -1, 0, 1, 2) before Top exceeds 1 and the
                ' free branch takes over.
                If triangle11_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the pointer here. It is stepped one pixel down from the
                    ' piece's own Top, so each move event at the top pushes the piece one
                    ' pixel inward. Example: Top 0 and pointer (300, 5) give (300, 1).
                    formNewPos.Y = triangle11_3.Top + 1
                    ' Location receives a copy of the Point structure, so later writes to the
                    ' shared formNewPos field do not move this piece again.
                    triangle11_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are written here but never read in these
                    ' handlers, and each drag event overwrites them.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top case on the other axis. Example: Left 1 and
                    ' pointer (0, 150) give (2, 150).
                    formNewPos.X = triangle11_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MousePosition, converted to Panel1's coordinates, is used as the piece's Location
                    ' as it stands, so the piece's top-left corner is placed at that point.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free branch repaints the whole form. The two edge branches move the
                    ' piece without this Refresh call.
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same sequence as the triangle11_3 handler, applied to triangle11_4 and its own Top and Left.
    ''' Example for the left branch: Left -2, Top 40 and pointer (5, 60) give (-1, 60). The
    ''' pointer's X is ignored until Left reaches 2.
    ''' </summary>
    Private Sub triangle11_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_4.MouseMoveEvent
        triangle11_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes from the piece, not the pointer, so dragging upward while Top is at
                    ' most 1 cannot lift the piece. The pointer's height has no effect in this
                    ' branch.
                    formNewPos.Y = triangle11_4.Top + 1
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X is taken from the piece here, so horizontal pointer motion is ignored
                    ' until this piece's Left passes 1.
                    formNewPos.X = triangle11_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle11_5 the same way. The edge tests read this piece's current Top and Left, so
    ''' a free move that lands at Top 1 (pointer at y 1) sends the next event into the top branch,
    ''' which yields Top 2.
    ''' </summary>
    Private Sub triangle11_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_5.MouseMoveEvent
        triangle11_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_5.Top <= 1 Then
                    ' The pointer's X is still followed in this branch, so the piece can slide
                    ' sideways along the top edge while Y is being stepped.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_5.Top + 1
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle11_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its child controls at once rather than waiting
                    ' for the next paint cycle.
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle11_6. Nothing here limits the right or bottom edges: a pointer at (900, 700)
    ''' in Panel1 coordinates is written as the Location whatever the size of Panel1.
    ''' </summary>
    Private Sub triangle11_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_6.MouseMoveEvent
        triangle11_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_6.Top <= 1 Then
                    ' PointToClient converts the screen-based MousePosition into Panel1's client
                    ' coordinates. The event's own x and y values are not used.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_6.Top + 1
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle11_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle12_1 with the same three branches. Free-branch example: Top 50, Left 80 and
    ''' pointer at Panel1 (120, 90) place the piece's top-left corner at (120, 90), and then the
    ''' form is refreshed.
    ''' </summary>
    Private Sub triangle12_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_1.MouseMoveEvent
        triangle12_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -1 gives Y 0, and Top 0 is still at most 1, so the next event
                    ' gives 1 and the one after gives 2.
                    formNewPos.Y = triangle12_1.Top + 1
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle12_2. Each call reads MousePosition afresh, so the placement reflects where
    ''' the pointer is when the handler runs.
    ''' </summary>
    Private Sub triangle12_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_2.MouseMoveEvent
        triangle12_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 and pointer (200, -30) give (200, 2). A pointer above the
                    ' panel cannot pull the piece back up while this branch applies.
                    formNewPos.Y = triangle12_2.Top + 1
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle12_3 identically. It writes the same shared formNewPos as every other
    ''' handler, so that field holds this piece's target only until another handler runs.
    ''' </summary>
    Private Sub triangle12_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_3.MouseMoveEvent
        triangle12_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_3.Top + 1
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left 0 and pointer (-50, 75) give (1, 75). One more event gives (2,
                    ' y), after which the free branch applies as long as Top is above 1.
                    formNewPos.X = triangle12_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle12_4. The Handles clause fixes which control this handler moves, so the piece
    ''' that moves is always triangle12_4, and sender is not consulted.
    ''' </summary>
    Private Sub triangle12_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_4.MouseMoveEvent
        triangle12_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_4.Top + 1
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Like the other free branches, this Refresh runs on every qualifying move
                    ' event, so a long drag repaints the form once per event.
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same pattern for triangle12_5. Path from the corner: at Top 0, Left 0 the top branch runs
    ''' first and takes Y to 1, then 2, over two events while X follows the pointer. If X is then
    ''' still at most 1, the left branch steps X.
    ''' </summary>
    Private Sub triangle12_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_5.MouseMoveEvent
        triangle12_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_5.Top + 1
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only this axis is stepped here. Y follows the pointer freely, so the piece
                    ' can slide up or down along the left edge.
                    formNewPos.X = triangle12_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle12_6. The free branch passes negative pointer values through: pointer (-15,
    ''' 40) with Top 30 and Left 20 gives Location (-15, 40). The next event then takes the left
    ''' branch and gives (-14, y).
    ''' </summary>
    Private Sub triangle12_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_6.MouseMoveEvent
        triangle12_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_6.Top + 1
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle13_1 by the same rules. Example: Top 5, Left 1 and pointer (30, 30). Top is
    ''' above 1 but Left is at most 1, so the result is (2, 30).
    ''' </summary>
    Private Sub triangle13_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_1.MouseMoveEvent
        triangle13_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y depends only on Top, so several move events from a pointer at rest
                    ' still advance the piece one pixel each.
                    formNewPos.Y = triangle13_1.Top + 1
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle13_2. The edge branches step only the axis at the edge, so a piece at Top 1,
    ''' Left 100 with pointer (140, 0) moves to (140, 2).
    ''' </summary>
    Private Sub triangle13_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_2.MouseMoveEvent
        triangle13_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_2.Top + 1
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle13_3. Location is set straight from the pointer, so the piece's corner, not
    ''' the point first grabbed, follows the cursor. Grabbing the piece 20 pixels right of its
    ''' corner makes it jump 20 pixels right on the first move.
    ''' </summary>
    Private Sub triangle13_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_3.MouseMoveEvent
        triangle13_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_3.Top + 1
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle13_4 with the usual three branches. Example in the top branch: Top -1 and
    ''' pointer (60, 300) give (60, 0), so the pointer's Y of 300 has no effect yet.
    ''' </summary>
    Private Sub triangle13_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_4.MouseMoveEvent
        triangle13_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_4.Top + 1
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle13_5. BringToFront runs on every event, even when the piece is already in
    ''' front, so whichever piece last received a move event ends up on top.
    ''' </summary>
    Private Sub triangle13_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_5.MouseMoveEvent
        triangle13_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_5.Top + 1
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle13_6. The left branch is tested only after Top, so Top 2 with Left 1 and
    ''' pointer (500, 500) gives (2, 500), not the pointer's X.
    ''' </summary>
    Private Sub triangle13_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_6.MouseMoveEvent
        triangle13_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_6.Top + 1
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle14_1 on the same terms. With the left button reported but _mouseDown False,
    ''' only the BringToFront call takes effect.
    ''' </summary>
    Private Sub triangle14_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_1.MouseMoveEvent
        triangle14_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle14_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 and pointer (75, 400) give (75, 1). Top stays within 1, so
                    ' the next event repeats this branch and gives (x, 2).
                    formNewPos.Y = triangle14_1.Top + 1
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles triangle14_2. Free-branch example with a large pointer position: (640, 480) becomes
    ''' the Location unchanged, and then Me.Refresh repaints the form.
    ''' </summary>
    Private Sub triangle14_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_2.MouseMoveEvent
        triangle14_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle14_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_2.Top + 1
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle14_3 by the same rules. Example: Top 1, Left 1 and pointer (3, 3). Top is
    ''' tested first, so the result is (3, 2). The next event with the pointer unchanged gives (3,
    ''' 3) through the free branch.
    ''' </summary>
    Private Sub triangle14_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_3.MouseMoveEvent
        triangle14_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle14_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_3.Top + 1
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The free branch is the only one that refreshes, so edge steps for this piece
                    ' are not followed by a forced repaint.
                    Me.Refresh()

                End If
            End If

        End If
    End Sub

End Class
