' Lets the user drag each of the triangle pieces named 49_2 through 52_2 around inside Panel1 with
' the left mouse button, using one MouseMove handler per piece, all built the same way. Each
' handler first raises its piece in the z-order. Then, while the event's button value is 1 and the
' _mouseDown flag is set, it reads the screen pointer, converts it to Panel1 client coordinates
' and sets the piece's Location from it. A piece whose Top or Left is 1 or less is stepped one
' pixel inward on that axis instead of following the pointer there. All handlers write the same
' shared fields, formNewPos, formPos, MouseNewPos and MouseCurrentPos, so after each event those
' fields describe the piece that was moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Drag handler for triangle49_2. The event args supply only the button. The position comes
    ''' from Control.MousePosition, read while the handler runs, so it is the pointer's location at
    ''' handling time.
    ''' </summary>
    Private Sub triangle49_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_2.MouseMoveEvent
        ' BringToFront runs before the button test, so passing the pointer over this piece with no
        ' button held still raises it above the other pieces.
        triangle49_2.BringToFront()
        ' A button value of 1 is the left button alone in the ActiveX mouse event convention. Any
        ' other value skips the move, including 3, where the left and right buttons are both held.
        If e.button = 1 Then

            ' The event's button and the class's _mouseDown flag must both hold. If either one is
            ' missing, the piece stays where it is, apart from the z-order change above.
            If _mouseDown Then

                ' The top edge is tested first. A piece touching both the top and the left edge is
                ' only nudged down, and its X still follows the pointer. Any
                ' Top up to 1 takes this branch.
                If triangle49_2.Top <= 1 Then
                    ' Control.MousePosition is in screen coordinates, and PointToClient converts
                    ' it to Panel1's client coordinates. For example, a pointer at screen (500,
                    ' 300) over a panel whose client origin sits at screen (200, 100) gives (300,
                    ' 200).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is relative. Y grows by 1 on each move event while the piece stays
                    ' in the edge band, so 1 becomes 2, rather than being set to a fixed
                    ' margin. The next event tests Top again, so several moves can pass before the
                    ' piece leaves the band.
                    formNewPos.Y = triangle49_2.Top + 1
                    ' Location is assigned as one Point, so X and Y change together in a single
                    ' move of the control.
                    triangle49_2.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated in all three branches. After any
                    ' handled move they hold the placed location and the pointer, in client
                    ' coordinates.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle49_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Like the Y step above, this adds to the piece's own Left.
                    ' For example, an X of 0 becomes 1.
                    formNewPos.X = triangle49_2.Left + 1
                    ' Y follows the pointer here. If the pointer's client Y is 1 or less, say 0,
                    ' the piece lands at (1, 0), and the next event takes the top branch instead,
                    ' setting Y to 1 while X follows the pointer again.
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Away from both edges, the piece's top-left corner is placed exactly on the
                    ' pointer, and the point where the piece was grabbed is not kept. A piece
                    ' grabbed 20 pixels into its width jumps so that its corner sits under the
                    ' pointer.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch calls Me.Refresh, which repaints the whole form at once.
                    ' The two edge branches move the piece without this forced repaint.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as triangle49_2, applied to triangle49_3. A change to the edge rules has to
    ''' be repeated in every one of these copies to keep the pieces behaving alike.
    ''' </summary>
    Private Sub triangle49_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_3.MouseMoveEvent
        triangle49_3.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                ' Top values of 0 and below also land here. A piece at Top -5 needs seven move
                ' events, going from -5 up to 2, before it leaves this branch.
                If triangle49_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' formNewPos is shared by every handler, but both its X and its Y are written
                    ' before it is used. So no value left over from another piece carries into
                    ' this one.
                    formNewPos.Y = triangle49_3.Top + 1
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle49_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle49_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle49_4. It has the same shape as the others; only the control it
    ''' reads and moves differs.
    ''' </summary>
    Private Sub triangle49_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_4.MouseMoveEvent
        triangle49_4.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                ' The edge test uses the piece's Top as it stands before this move, not the
                ' pointer. So even a pointer dragged far above the panel only steps the piece down
                ' by one per event.
                If triangle49_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_4.Top + 1
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle49_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left is read before Location is assigned, so the step starts from where the
                    ' piece stood when this event began.
                    formNewPos.X = triangle49_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle49_5, following the same three-way choice between the top edge, the
    ''' left edge and a free move.
    ''' </summary>
    Private Sub triangle49_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_5.MouseMoveEvent
        triangle49_5.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle49_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, a piece at Top 1 with the pointer at client (80, -10) is placed
                    ' at (80, 2). It leaves the edge band in this one event.
                    formNewPos.Y = triangle49_5.Top + 1
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle49_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle49_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is repainted on every free move event, so a fast drag repaints it
                    ' as often as move events arrive.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle49_6.
    ''' </summary>
    Private Sub triangle49_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_6.MouseMoveEvent
        triangle49_6.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle49_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_6.Top + 1
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle49_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This branch is reached only when Top is above 1, so the left step never
                    ' alters Y. Y is copied straight from the pointer on the next line.
                    formNewPos.X = triangle49_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Only the top and left edges are tested. A pointer past Panel1's right or
                    ' bottom side yields client coordinates beyond the panel's size, and the piece
                    ' is placed there as given.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle50_1.
    ''' </summary>
    Private Sub triangle50_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_1.MouseMoveEvent
        triangle50_1.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle50_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_1.Top + 1
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle50_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For example, a piece at Left -3 and Top 40, with the pointer at client (-8,
                    ' 55), goes to (-2, 55): only X steps, and Y copies the pointer.
                    formNewPos.X = triangle50_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle50_2.
    ''' </summary>
    Private Sub triangle50_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_2.MouseMoveEvent
        triangle50_2.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                ' The band includes 1 itself, so a piece at Top exactly 1 is still stepped rather
                ' than following the pointer.
                If triangle50_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_2.Top + 1
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle50_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle50_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh comes after the location and both position fields are updated, so
                    ' the repaint shows the piece at its new place.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle50_3.
    ''' </summary>
    Private Sub triangle50_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_3.MouseMoveEvent
        triangle50_3.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle50_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Whatever the pointer's Y, a piece at Top 0 gets Y 1 on this event and 2 on
                    ' the next. On the third event, if the button is still held and its Left is
                    ' above 1, it follows the pointer.
                    formNewPos.Y = triangle50_3.Top + 1
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle50_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle50_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle50_4.
    ''' </summary>
    Private Sub triangle50_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_4.MouseMoveEvent
        triangle50_4.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                ' Because Top is tested first, a piece at (0, 0) steps to (pointer X, 1), then to
                ' (pointer X, 2). Only after it leaves the top band can the Left branch step its
                ' X.
                If triangle50_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_4.Top + 1
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle50_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle50_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle50_5.
    ''' </summary>
    Private Sub triangle50_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_5.MouseMoveEvent
        triangle50_5.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle50_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_5.Top + 1
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle50_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle50_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos receives the pointer as read at the start of this event, not
                    ' the placed location. In the edge branches it therefore differs from formPos;
                    ' for example, a pointer at (0, 30) gives formPos (1, 30).
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle50_6.
    ''' </summary>
    Private Sub triangle50_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_6.MouseMoveEvent
        triangle50_6.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                ' The three branches are exclusive, so each event moves the piece once at most, on
                ' whichever rule matches first.
                If triangle50_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_6.Top + 1
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle50_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle50_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle51_1.
    ''' </summary>
    Private Sub triangle51_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_1.MouseMoveEvent
        triangle51_1.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                ' Pieces are tested one at a time, each against its own Top and Left, so one piece
                ' stepping off an edge does not affect any other piece.
                If triangle51_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_1.Top + 1
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle51_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle51_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle51_2.
    ''' </summary>
    Private Sub triangle51_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_2.MouseMoveEvent
        triangle51_2.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle51_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_2.Top + 1
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle51_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle51_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle51_3.
    ''' </summary>
    Private Sub triangle51_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_3.MouseMoveEvent
        triangle51_3.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle51_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_3.Top + 1
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle51_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle51_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MouseNewPos is read fresh in each branch before it is used, so its value
                    ' from a previous event or another piece never decides this move.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle51_4.
    ''' </summary>
    Private Sub triangle51_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_4.MouseMoveEvent
        triangle51_4.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle51_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_4.Top + 1
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle51_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle51_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Me.Refresh is the last step, so any paint code that reads the shared
                    ' position fields during the repaint sees this piece's values.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle51_5.
    ''' </summary>
    Private Sub triangle51_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_5.MouseMoveEvent
        triangle51_5.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle51_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Repeated events while the pointer stays above the panel raise Top by one
                    ' each time: 0, then 1, then 2. After that, the free branch puts the piece
                    ' straight back under the pointer's Y, which may be negative again.
                    formNewPos.Y = triangle51_5.Top + 1
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle51_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle51_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle51_6.
    ''' </summary>
    Private Sub triangle51_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_6.MouseMoveEvent
        triangle51_6.BringToFront()
        If e.button = 1 Then

            ' When _mouseDown is false, the handler still brings the piece to the front but writes
            ' none of the shared position fields.
            If _mouseDown Then

                If triangle51_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_6.Top + 1
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle51_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle51_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle52_1.
    ''' </summary>
    Private Sub triangle52_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_1.MouseMoveEvent
        triangle52_1.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                If triangle52_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_1.Top + 1
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle52_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle52_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle52_2, the last of this set of pieces, with the same edge rules as
    ''' the rest.
    ''' </summary>
    Private Sub triangle52_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_2.MouseMoveEvent
        triangle52_2.BringToFront()
        If e.button = 1 Then

            If _mouseDown Then

                ' For example, a piece at (5, 1) with the pointer at client (40, 0) moves to (40,
                ' 2). Its X jumps to the pointer while its Y takes the one-pixel step.
                If triangle52_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_2.Top + 1
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle52_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle52_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As with the other pieces, this is the only place where this handler forces a
                    ' repaint of the form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
