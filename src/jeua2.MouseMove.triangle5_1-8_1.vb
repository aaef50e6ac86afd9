' Moves nineteen transparent picture pieces around Panel1 as they are dragged with the left mouse
' button. Each handler serves one piece and differs from the others only in the control it reads
' and moves. On every mouse-move event a handler raises its piece; then, if the button mask is 1
' and the form-level _mouseDown flag is already True, it converts the screen pointer position to
' Panel1 coordinates and sets the piece's Location from it. Pieces whose Top or Left is 1 or less
' are instead eased inward one pixel per event on that axis. All handlers write the same fields,
' MouseNewPos, formNewPos, formPos and MouseCurrentPos, so after any move those fields describe
' whichever piece moved last.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs for every pointer move the triangle5_1 control reports, whether or not a button is
    ''' held; e.button carries the button mask of that event.
    ''' </summary>
    Private Sub triangle5_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_1.MouseMoveEvent
        ' This runs before any test, so just passing the pointer over the piece lifts it above its
        ' siblings in z-order, and a dragged piece stays drawn over the pieces it crosses.
        triangle5_1.BringToFront()


        ' The mask must equal exactly 1, the left button alone; with left and right held together
        ' the value is 3 and the piece does not move.
        If e.button = 1 Then

            ' _mouseDown is a form-level flag shared by every piece's handler, and nothing here
            ' changes it; while it is False a left-button move only raises the piece.
            If _mouseDown = True Then
                ' This compares the piece's Top with Panel1's top edge, with one pixel of slack:
                ' a piece whose Top is 1 or less takes this branch. This test
                ' runs before the left one, so a piece that meets both tests gets only the
                ' vertical step on that move.
                If triangle5_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the pointer here. It grows by one from the piece's own Top,
                    ' so a piece at Y 0 goes to 1, then to 2 on the next move, while X still follows
                    ' the pointer.
                    formNewPos.Y = triangle5_1.Top + 1
                    ' Point is a structure, so this copies formNewPos into the piece, and later
                    ' writes to the field by any handler do not move this piece again.
                    triangle5_1.Location = formNewPos
                    ' formPos ends up holding the Location just set and MouseCurrentPos the
                    ' pointer in panel coordinates; every branch of every handler overwrites both,
                    ' so they always reflect the most recent move of any piece.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top case. X steps up by one from the piece's own Left,
                    ' and Y follows the pointer. It is reached only when the top test has failed.
                    formNewPos.X = triangle5_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MousePosition is converted to Panel1's coordinates, those of Location, so
                    ' the piece's top-left corner lands on the pointer rather than the point where
                    ' it was grabbed.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Refresh repaints the form and its child controls at once; only this
                    ' free-drag branch calls it, and the two edge branches set Location without
                    ' it.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle5_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_2.MouseMoveEvent
        ' Raising happens on each event, so during a drag this call repeats many times even though
        ' the piece is already in front.
        triangle5_2.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Leaving the edge takes a few events: with Top at 1 the piece goes to 2 on this
                ' move, then on the next move Top is 2, this test fails, and the piece jumps to
                ' the pointer in the free branch.
                If triangle5_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_2.Top + 1
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' For example, if Panel1's client origin sits at screen (100, 50) and the
                    ' pointer is at screen (260, 170), this gives (160, 120), and that becomes the
                    ' piece's new Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle5_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_3.MouseMoveEvent
        ' Z-order changes whether or not a drag follows, so the last piece hovered is the one
        ' drawn on top.
        triangle5_3.BringToFront()


        If e.button = 1 Then


            ' The button test and the flag test are nested, so both must pass: button 1 with the
            ' flag False, or the flag True with no button, leaves Location unchanged.
            If _mouseDown = True Then
                If triangle5_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_3.Top + 1
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer is read again in each branch, so each event uses the live
                    ' position rather than the one stored in MouseCurrentPos by the previous
                    ' event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Repainting here also redraws the pieces the dragged one has just uncovered.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle5_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_4.MouseMoveEvent
        triangle5_4.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' A piece lying at Top -10 does not snap back: each event adds one, giving -9, -8
                ' and so on while X tracks the pointer, until Top reaches 2.
                If triangle5_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_4.Top + 1
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X is taken from the piece rather than the pointer, so however far left the
                    ' pointer goes, Left rises by exactly one per event in this branch.
                    formNewPos.X = triangle5_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' No test bounds the piece at Panel1's right or bottom edge; pointer
                    ' coordinates beyond them are used as they are.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle5_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_5.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle5_5.
        triangle5_5.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' The limit is 1, not 0, so a piece whose Top is exactly 1 still counts as at the
                ' edge and is pushed to 2.
                If triangle5_5.Top <= 1 Then
                    ' The pointer is read even in this branch because X still follows it and
                    ' MouseCurrentPos is updated from it.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_5.Top + 1
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' A pointer at the panel's top or left edge gives a coordinate of 0 here, and
                    ' the next event then takes one of the edge branches.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle5_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_6.MouseMoveEvent
        triangle5_6.BringToFront()


        ' Any mask other than 1, including 0 for no button, skips the whole move.
        If e.button = 1 Then


            If _mouseDown = True Then
                ' In this branch the pointer's Y is read but not used for the piece; only X moves
                ' with the pointer.
                If triangle5_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_6.Top + 1
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come from the same converted point, so the piece's top-left
                    ' corner lands on the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same handling as the other pieces, applied to triangle6_1.
    ''' </summary>
    Private Sub triangle6_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_1.MouseMoveEvent
        triangle6_1.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' The top test wins when both edges qualify: a piece at (0, 0) with the pointer at
                ' panel (50, 40) goes to (50, 1), and its Left is left to the pointer.
                If triangle6_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_1.Top + 1
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is a field shared by every handler; each branch writes both of
                    ' its coordinates before Location is set, so no value from another piece's
                    ' move carries over.
                    formNewPos.X = triangle6_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Me refers to the form, so the whole form repaints and not just the piece.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle6_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_2.MouseMoveEvent
        ' Raising comes first so the piece is already on top when its new Location is drawn.
        triangle6_2.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Reached only while the left button is held and _mouseDown is True; a piece near
                ' the top edge steps down one pixel per event here.
                If triangle6_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_2.Top + 1
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle6_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MousePosition is in screen pixels, and the conversion gives Panel1's client
                    ' coordinates, so moving the form on screen does not change where the piece
                    ' lands.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle6_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_3.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle6_3.
        triangle6_3.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                If triangle6_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_3.Top + 1
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle6_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With Top and Left both at 2 or more, the piece is placed at the pointer; for
                    ' a pointer at panel (75, 12) that is Location (75, 12).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle6_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_4.MouseMoveEvent
        ' Raises triangle6_4 whether or not a drag is in progress.
        triangle6_4.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Top is read before the move, so the test looks at where the piece is now, not at
                ' where the pointer is.
                If triangle6_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_4.Top + 1
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only Left changes relative to the piece's own position; Y is set from the
                    ' pointer, so vertical drags work normally while the piece climbs off the left
                    ' edge.
                    formNewPos.X = triangle6_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Repaints after the free move so the form shows the new position at once.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle6_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_5.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle6_5.
        triangle6_5.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Once a piece reaches Top 2 it stays under the pointer until a free move places
                ' it at 1 or less again.
                If triangle6_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_5.Top + 1
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle6_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The piece's top-left corner goes to the pointer, so the pointer ends up at
                    ' that corner while dragging.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle6_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_6.MouseMoveEvent
        ' Raising on each event means the piece under the pointer keeps coming to the front even
        ' when nothing is dragged.
        triangle6_6.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' The test for triangle6_6 reads its own Top, so one piece at the edge has no
                ' effect on the others.
                If triangle6_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_6.Top + 1
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle6_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Every piece's handler writes the same MouseNewPos field, so its value after
                    ' this line is the last pointer position from whichever piece moved.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle7_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_1.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle7_1.
        triangle7_1.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Top of 1 or less sends the piece here; at Top 1 it moves to 2 and the next event
                ' takes the free branch.
                If triangle7_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_1.Top + 1
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle7_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With the pointer at screen (400, 300) and Panel1's client origin at screen
                    ' (150, 100), the piece is placed at (250, 200).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle7_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_2.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle7_2.
        triangle7_2.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' For a piece at Top -1, the next three events give Tops of 0, 1 and 2; on the
                ' fourth the piece follows the pointer again.
                If triangle7_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_2.Top + 1
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_2.Left <= 1 Then
                    ' Reached only when Top is 2 or more, so this branch never changes Y relative
                    ' to the piece.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle7_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle7_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_3.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle7_3.
        triangle7_3.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' The edge tests use the piece's current Top and Left, so a move that puts the
                ' piece at 1 or less sends the next event here.
                If triangle7_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_3.Top + 1
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle7_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Pointer coordinates are used without any offset, so the piece's corner goes
                    ' to the pointer position.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle7_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_4.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle7_4.
        triangle7_4.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Only the left button with _mouseDown True reaches this test.
                If triangle7_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_4.Top + 1
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step is exactly one pixel per event, so crossing from Left -20 to 2
                    ' takes twenty-two events.
                    formNewPos.X = triangle7_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle7_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_5.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle7_5.
        triangle7_5.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Both edge branches end like the free one, storing formPos and MouseCurrentPos,
                ' but without the repaint.
                If triangle7_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_5.Top + 1
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle7_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The free branch is the only one in which both X and Y follow the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle7_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_6.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle7_6.
        triangle7_6.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' A piece at (0, 5) is handled here: Top 0 sends it to Top 1, and Left comes from
                ' the pointer.
                If triangle7_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_6.Top + 1
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle7_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The coordinates are relative to Panel1's client area, matching the
                    ' coordinate space of Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle8_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_1.MouseMoveEvent
        ' Same handling as the other pieces, applied to triangle8_1.
        triangle8_1.BringToFront()


        If e.button = 1 Then


            If _mouseDown = True Then
                ' Once the pointer places a piece at Top 1 or less, each later event moves it one
                ' pixel down from there.
                If triangle8_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_1.Top + 1
                    triangle8_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle8_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' At Left 1 the piece moves to 2, and the next event places it at the pointer.
                    formNewPos.X = triangle8_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' The repaint covers the whole form, so every piece shows its current position
                    ' after this move.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

End Class
