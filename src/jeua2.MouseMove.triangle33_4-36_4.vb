' Drag handling for a set of triangle pieces, one MouseMoveEvent handler per piece, each with the
' same body. Every move event raises the piece in z-order. The piece moves only while the event's
' button value is 1 and the shared _mouseDown flag is true. Its new location is the pointer
' position converted into Panel1 client coordinates. When the piece's Top or Left is at most 1,
' that axis is instead pushed one pixel from the piece's own position. All handlers share the
' fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, and none of them sets _mouseDown,
' so when a drag starts and ends is decided outside these handlers.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles move events for triangle33_4. The drag has three exclusive modes chosen from the
    ''' piece's current edges: the Top test runs first, then the Left test, and free follow applies
    ''' only when both fail.
    ''' </summary>
    Private Sub triangle33_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_4.MouseMoveEvent
        ' BringToFront runs before the button test, so simply moving the pointer over the piece
        ' raises it above its siblings, even when no drag is in progress.
        triangle33_4.BringToFront()
        ' Two gates must both pass before the piece moves: the event's button value must be 1 and
        ' the shared _mouseDown flag must be true. If either fails, only the z-order change above
        ' takes effect.
        If e.button = 1 Then

            ' _mouseDown is one flag shared by every piece's handler, so it can't tell which piece
            ' the drag began on. Any piece the pointer moves over while it is true and the button
            ' value is 1 follows the pointer.
            If (_mouseDown) Then
                ' Compares the piece's Top with Panel1's top edge plus one pixel. At or below
                ' that value, the vertical follow is replaced by a nudge.
                If triangle33_4.Top <= 1 Then
                    ' MousePosition is in screen coordinates. PointToClient maps it into Panel1's
                    ' client area, and the handler assigns that result directly as the piece's
                    ' Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the pointer and is the piece's own Top plus one. Example:
                    ' the piece at (200, 0) and pointer (300, 0) give location (300, 1). Each
                    ' further move event in this state adds another pixel until the Top test
                    ' fails.
                    formNewPos.Y = triangle33_4.Top + 1


                    ' Setting Location moves the piece at once. Apart from the one-pixel edge
                    ' nudges, nothing limits how far past Panel1's right or bottom edge the piece
                    ' can go.
                    triangle33_4.Location = formNewPos

                    ' formPos and MouseCurrentPos keep the last location and pointer position. The
                    ' handlers here write them but never read them.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' This test is reached only when Top is above 1. A piece at both edges, for
                    ' example (0, 0), therefore takes the top branch: with the pointer at (50, 30)
                    ' it moves to (50, 1), not to (1, 30).
                    If triangle33_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Mirror of the top branch: X grows by one from the piece's own Left
                        ' while Y follows the pointer. Example: the piece at (1, 80) and pointer
                        ' (0, 120) give (2, 120).
                        formNewPos.X = triangle33_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        ' The piece's Y is now the pointer's Y, so a piece on the left edge can
                        ' still slide freely up and down while X creeps right one pixel per event.
                        triangle33_4.Location = formNewPos

                        ' In this branch MouseCurrentPos gets the full pointer position, even
                        ' though only its Y was used for the location.
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        ' Free follow sets the piece's top-left to the pointer's Panel1
                        ' coordinates. There is no offset for where inside the piece it was
                        ' grabbed.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Each branch assigns both X and Y of the shared formNewPos. No axis value
                        ' carries over from an earlier event or from another piece's handler.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle33_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Only the free-follow branch calls Me.Refresh. The two edge branches move
                        ' the piece without forcing a repaint of the form.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Same body as triangle33_4, bound to triangle33_5. Every piece has its own handler with the
    ''' same body, so a change to the drag rules has to be repeated in each handler to keep the
    ''' pieces consistent.
    ''' </summary>
    Private Sub triangle33_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_5.MouseMoveEvent
        triangle33_5.BringToFront()
        ' A move event with any other button value still raises triangle33_5 but doesn't move it.
        If e.button = 1 Then

            If (_mouseDown) Then
                ' The threshold is inclusive. A piece nudged from Top 0 to 1 still matches on the
                ' next event and is nudged again to 2 before free follow can resume.
                If triangle33_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' If the pointer stays above the panel, say at Y -10, the nudges raise Top to
                    ' 2. Free follow then sets Top back to -10, and the nudges start again from
                    ' -9, so the piece cycles instead of settling.
                    formNewPos.Y = triangle33_5.Top + 1


                    triangle33_5.Location = formNewPos

                    formPos = formNewPos
                    ' The pointer position is stored even though its Y played no part in this
                    ' location.
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle33_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The left nudge reads the piece's own Left, so the pointer's X has no
                        ' effect in this branch however far it moves.
                        formNewPos.X = triangle33_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle33_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Pointer at (250, 140) in Panel1 coordinates puts triangle33_5's top-left
                        ' corner exactly at (250, 140). The pointer therefore sits on the corner,
                        ' not at the spot where the piece was grabbed.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle33_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the whole form and its children synchronously on every
                        ' free-follow event, not only the area around the moved piece.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Same drag logic as triangle33_4, applied to triangle33_6. Its nudges
    ''' continue from its own Top or Left.
    ''' </summary>
    Private Sub triangle33_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_6.MouseMoveEvent
        triangle33_6.BringToFront()
        ' The button value is checked before _mouseDown. Both checks happen after BringToFront, so
        ' the z-order change never depends on them.
        If e.button = 1 Then

            If (_mouseDown) Then
                ' A piece whose Top is already negative, for example -5, is walked down one pixel
                ' per event (-4, -3, ...) until Top exceeds 1.
                If triangle33_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y depends only on triangle33_6's current Top, so vertical pointer motion is
                    ' ignored until the piece leaves this branch.
                    formNewPos.Y = triangle33_6.Top + 1


                    triangle33_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle33_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' A Left of 1 becomes 2, which fails this test on the next event. If the
                        ' Top test also fails, free follow then takes over.
                        formNewPos.X = triangle33_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle33_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Free follow ignores the piece's previous location entirely; each event
                        ' places it from the pointer alone.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle33_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' This repaint happens only after the location change above, so the form
                        ' is redrawn with the piece already in its new place.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle34_1 with the same three-way edge logic as triangle33_4.
    ''' </summary>
    Private Sub triangle34_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_1.MouseMoveEvent
        ' Because raising happens on every event, the piece under the pointer at the most recent
        ' move ends up topmost among its siblings.
        triangle34_1.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' Top takes precedence over Left here. For a piece at (0, 0), the Left test isn't
                ' reached until after two vertical nudges lift Top to 2.
                If triangle34_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle34_1 at (120, 1) with the pointer at (90, -20) moves to
                    ' (90, 2), because X follows the pointer while Y ignores it.
                    formNewPos.Y = triangle34_1.Top + 1


                    triangle34_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle34_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: triangle34_1 at (0, 60) with the pointer at (-15, 75) moves to
                        ' (1, 75).
                        formNewPos.X = triangle34_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The pointer's coordinates become the location without clamping, so
                        ' negative pointer values put the piece partly outside Panel1's top-left.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Skipping this call in the edge branches means those nudges rely on the
                        ' normal paint cycle for the form to update.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle34_2, identical to triangle33_4's apart from the control it moves.
    ''' </summary>
    Private Sub triangle34_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_2.MouseMoveEvent
        triangle34_2.BringToFront()
        If e.button = 1 Then

            ' With _mouseDown false, the piece only comes to the front, even while the button
            ' value is 1.
            If (_mouseDown) Then
                ' The Top test comes first and uses the piece's current location, which a previous
                ' event of this same handler may just have set.
                If triangle34_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_2.Top + 1


                    ' Only one pixel of vertical change is applied per event in this branch, so
                    ' how far the piece moves depends on how many move events arrive.
                    triangle34_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle34_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The Left nudge adds exactly one pixel regardless of how far left the
                        ' pointer is.
                        formNewPos.X = triangle34_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        ' Once both edges are clear, a single event can move the piece any
                        ' distance, since the location jumps straight to the pointer.
                        triangle34_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    Private Sub triangle34_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_3.MouseMoveEvent
        ' The raise happens before any button or flag check, on every move event this control
        ' delivers.
        triangle34_3.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' A piece resting at Top 1 after a nudge still matches here, so it stays in the
                ' vertical-nudge mode for one more event.
                If triangle34_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is taken from triangle34_3's own Top, so the sequence continues from
                    ' wherever the piece is, not from the pointer.
                    formNewPos.Y = triangle34_3.Top + 1


                    triangle34_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle34_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Mirror of the vertical nudge: X continues from triangle34_3's own Left,
                        ' one pixel per event.
                        formNewPos.X = triangle34_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' In free follow MouseNewPos and formNewPos hold the same coordinates, so
                        ' formPos and MouseCurrentPos end up equal after this branch.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle34_4 with the same drag rules as the other pieces.
    ''' </summary>
    Private Sub triangle34_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_4.MouseMoveEvent
        triangle34_4.BringToFront()
        ' A move event with button value 1 is needed on every event; between events the piece does
        ' nothing on its own.
        If e.button = 1 Then

            If (_mouseDown) Then
                ' Top 1 and Top -50 are treated the same here: both take the one-pixel vertical
                ' nudge.
                If triangle34_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 goes to 1, and Top 1 goes to 2, after which the next event is
                    ' judged by the Left test.
                    formNewPos.Y = triangle34_4.Top + 1


                    triangle34_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle34_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The Left test runs only after the Top test failed, so Y here follows the
                        ' pointer freely.
                        formNewPos.X = triangle34_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Pointer at (0, 0) in Panel1 coordinates places the piece at (0, 0), and
                        ' the next event then takes the top branch.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh is called after the shared fields are updated, so any paint code
                        ' reading them sees the new values.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle34_5; it shares the module fields with all other pieces, so only one
    ''' drag at a time is tracked.
    ''' </summary>
    Private Sub triangle34_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_5.MouseMoveEvent
        triangle34_5.BringToFront()
        ' With any other button value, nothing below runs and the shared fields keep their
        ' previous values.
        If e.button = 1 Then

            If (_mouseDown) Then
                ' The top branch runs before the left branch, so a corner position always resolves
                ' to vertical nudges first.
                If triangle34_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle34_5 at (10, -3) with the pointer at (40, 5) moves to (40,
                    ' -2).
                    formNewPos.Y = triangle34_5.Top + 1


                    triangle34_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle34_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: triangle34_5 at (-4, 30) with the pointer at (8, 44) moves to
                        ' (-3, 44).
                        formNewPos.X = triangle34_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Each free-follow event rereads MousePosition rather than using the
                        ' event's own coordinates.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The repaint covers the whole form, which is why it is done only when the
                        ' piece is in free follow.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Same drag logic as triangle33_4, applied to triangle34_6. Its nudges start from its own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle34_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_6.MouseMoveEvent
        ' Raising triangle34_6 happens even if the drag flag belongs to a drag that started on
        ' another piece.
        triangle34_6.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' The test reads triangle34_6's current Top, which can have been set by this
                ' handler's previous event.
                If triangle34_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y depends only on the piece itself, so the pointer can be anywhere
                    ' vertically while this branch runs.
                    formNewPos.Y = triangle34_6.Top + 1


                    triangle34_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle34_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X grows by one per event until Left passes 1; the pointer's X is not
                        ' consulted until then.
                        formNewPos.X = triangle34_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Both axes come from the same converted pointer value, so the piece lands
                        ' on the pointer in one step.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle34_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Edge nudges are not followed by a Refresh; only free follow forces the
                        ' form to redraw.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle35_1, with the same three modes chosen from Top and Left.
    ''' </summary>
    Private Sub triangle35_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_1.MouseMoveEvent
        triangle35_1.BringToFront()
        If e.button = 1 Then

            ' The shared flag is read but never changed here, so a drag continues until something
            ' outside these handlers clears it.
            If (_mouseDown) Then
                ' Precedence matters: swapping this test with the Left test would send corner
                ' pieces into horizontal nudges first.
                If triangle35_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle35_1 at (300, 1) with the pointer at (310, 400) moves to
                    ' (310, 2); the large pointer Y is ignored.
                    formNewPos.Y = triangle35_1.Top + 1


                    triangle35_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle35_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: triangle35_1 at (1, 200) with the pointer at (-30, 180) moves
                        ' to (2, 180).
                        formNewPos.X = triangle35_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' A move to the far right or bottom of Panel1 is taken as is, since this
                        ' branch has no upper-bound check.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle35_2; its body is a copy of triangle33_4's, bound to this control.
    ''' </summary>
    Private Sub triangle35_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_2.MouseMoveEvent
        triangle35_2.BringToFront()
        ' Only events with button value 1 can move the piece; other values fall straight through
        ' to End Sub.
        If e.button = 1 Then

            If (_mouseDown) Then
                ' This test sees the location set by this handler's previous event, so repeated
                ' events step Top upward one pixel at a time.
                If triangle35_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_2.Top + 1


                    triangle35_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle35_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' A Left of -1 becomes 0 and then 1, and both values still match this
                        ' branch on the next event.
                        formNewPos.X = triangle35_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The piece's top-left corner, not its centre, is placed under the
                        ' pointer.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    Private Sub triangle35_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_3.MouseMoveEvent
        ' Like every handler here, this one raises triangle35_3 unconditionally before checking
        ' the drag state.
        triangle35_3.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' A piece dropped with Top 0 needs two further move events before the pointer
                ' controls its Y again.
                If triangle35_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_3.Top + 1


                    triangle35_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle35_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Y still follows the pointer in this branch, so vertical dragging along
                        ' the left edge works normally.
                        formNewPos.X = triangle35_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The same converted pointer point feeds both MouseNewPos and the
                        ' location, so they agree exactly.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle35_4, using the same edge thresholds of 1 on Top and Left.
    ''' </summary>
    Private Sub triangle35_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_4.MouseMoveEvent
        triangle35_4.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' The two edge tests are nested, not separate, so at most one axis is nudged per
                ' event.
                If triangle35_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle35_4 at (75, 1) with the pointer at (80, 1) moves to (80,
                    ' 2).
                    formNewPos.Y = triangle35_4.Top + 1


                    triangle35_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle35_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: triangle35_4 at (1, 90) with the pointer at (1, 95) moves to
                        ' (2, 95).
                        formNewPos.X = triangle35_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Pointer coordinates outside Panel1 are still used, since PointToClient
                        ' returns them whether or not the pointer is inside the panel.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    Private Sub triangle35_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_5.MouseMoveEvent
        ' BringToFront changes the order among the piece's siblings every time the pointer moves
        ' over it.
        triangle35_5.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' Inclusive test: Top values of 1 and below all take the vertical nudge.
                If triangle35_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_5.Top + 1


                    triangle35_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle35_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The new X depends only on triangle35_5's own Left, so repeated events
                        ' walk it right one pixel at a time.
                        formNewPos.X = triangle35_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The free-follow location is exactly the pointer point; a maintainer
                        ' adding a grab offset would subtract it here.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_5.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Same drag logic as triangle33_4, applied to triangle35_6. Its nudges start from its own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle35_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_6.MouseMoveEvent
        triangle35_6.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' A corner piece of triangle35_6 is handled by this branch first, with its X
                ' following the pointer.
                If triangle35_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_6.Top + 1


                    triangle35_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle35_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Each event adds exactly one pixel; a fast horizontal pointer motion does
                        ' not speed up the nudge.
                        formNewPos.X = triangle35_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' In this branch the pointer position fully determines the location,
                        ' unlike the two edge branches.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle35_6.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle36_1; the same three-way logic as triangle33_4, acting on this control.
    ''' </summary>
    Private Sub triangle36_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_1.MouseMoveEvent
        triangle36_1.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' Top is tested first, so a piece in the corner is moved down before the Left test
                ' can apply.
                If triangle36_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle36_1 at (0, 0) with the pointer at (20, 20) moves to (20,
                    ' 1), and on the next event to (pointer X, 2).
                    formNewPos.Y = triangle36_1.Top + 1


                    triangle36_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle36_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Horizontal nudges start from triangle36_1's own Left, never from the
                        ' pointer.
                        formNewPos.X = triangle36_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_1.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle36_2, identical in behaviour to the other piece handlers.
    ''' </summary>
    Private Sub triangle36_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_2.MouseMoveEvent
        triangle36_2.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' If the pointer stays at a negative Y, this branch and free follow take turns, so
                ' the piece never rests above Top 2.
                If triangle36_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_2.Top + 1


                    triangle36_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle36_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left 1 becomes 2, then the next event falls through to free
                        ' follow if Top is also above 1.
                        formNewPos.X = triangle36_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Both axes are reassigned here, so no value left in formNewPos by another
                        ' piece affects triangle36_2.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_2.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle36_3, with the same button gate, shared flag and edge rules as the
    ''' others.
    ''' </summary>
    Private Sub triangle36_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_3.MouseMoveEvent
        triangle36_3.BringToFront()
        If e.button = 1 Then

            If (_mouseDown) Then
                ' The test uses the piece's location from this handler's previous event, since all
                ' three branches assign it.
                If triangle36_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_3.Top + 1


                    triangle36_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle36_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X ignores the pointer until Left exceeds 1.
                        formNewPos.X = triangle36_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The pointer at (400, 300) places triangle36_3's top-left corner at (400,
                        ' 300) in Panel1 coordinates.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_3.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handler for triangle36_4; the same body as every other piece handler, bound to this control.
    ''' </summary>
    Private Sub triangle36_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_4.MouseMoveEvent
        triangle36_4.BringToFront()
        ' With any other button value the handler ends after raising the piece.
        If e.button = 1 Then

            If (_mouseDown) Then
                ' Top values of 1 and below take the vertical nudge, checked before Left.
                If triangle36_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle36_4 at (5, -2) with the pointer at (60, 10) moves to (60,
                    ' -1).
                    formNewPos.Y = triangle36_4.Top + 1


                    triangle36_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    If triangle36_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: triangle36_4 at (0, 50) with the pointer at (100, 70) moves to
                        ' (1, 70), ignoring the pointer's X.
                        formNewPos.X = triangle36_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos

                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The pointer point becomes the location directly, with no grab offset and
                        ' no clamping.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y


                        triangle36_4.Location = formNewPos

                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' As in every handler, the forced repaint happens only in free follow.
                        Me.Refresh()

                    End If
                End If
            End If

        End If
    End Sub
End Class
