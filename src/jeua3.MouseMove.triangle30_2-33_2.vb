' Drags picture controls inside Panel1, with one MouseMove handler per control running identical
' steps. Each handler raises its control, then, only while the event reports the left button and
' the class-wide _mouseDown flag is True, moves the control's top-left corner to the pointer in
' Panel1 client coordinates and repaints the form. A control whose Top or Left is already 1 or
' less is instead stepped one pixel inward on that axis while the other axis tracks the pointer.
' The handlers share formNewPos, MouseNewPos, formpos and mousecurrentpos, so these hold whatever
' the last-moved control wrote, and _mouseDown must be set True elsewhere in the class before any
' drag moves a piece.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The sender argument is not consulted; the body names triangle30_2 directly in eight places,
    ''' so reusing this handler for another piece means changing every one of them as well as the
    ''' Handles clause.
    ''' </summary>
    Private Sub triangle30_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_2.MouseMoveEvent
        ' Runs before the button and flag tests, so any pointer movement over the piece, pressed
        ' or not, lifts it above its siblings in Panel1's z-order.
        triangle30_2.BringToFront()
        ' The ActiveX event passes the VB button mask, where 1 is the left button alone; the test
        ' is an exact match, so left plus right (3) skips the whole move.
        If e.button = 1 Then
            ' Both the event's button value and this class-level flag must agree; if the flag is
            ' still True after release, the button test alone keeps the piece from moving.
            If _mouseDown = True Then
                ' The top edge is tested before the left edge. A piece in the corner gets only the
                ' vertical nudge, while its X follows the pointer. Example: any
                ' piece Top of 1 or less takes this branch.
                If triangle30_2.Top <= 1 Then
                    ' Control.MousePosition is read fresh on each event and converted from screen
                    ' to Panel1 coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Adds 1 to the piece's own Top, not to the pointer Y. A Top
                    ' of 0 becomes 1, and each further event at the edge steps one more pixel
                    ' down.
                    formNewPos.Y = triangle30_2.Top + 1
                    ' Visual Basic names are case-insensitive, so formnewpos here is the same
                    ' field as formNewPos above; Location receives a copy of the Point structure.
                    triangle30_2.Location = formnewpos
                    ' formpos and mousecurrentpos are shared by every handler in the class, so
                    ' after any event they hold the position of whichever piece moved last, not of
                    ' this one in particular.
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    ' Reached only when the top test fails. It applies the same rule to X: a
                    ' piece Left of 1 or less takes this branch.
                    If triangle30_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The same one-pixel step as the top edge, applied to the piece's
                        ' own Left.
                        formNewPos.X = triangle30_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        ' Free-move branch. No grab offset is subtracted, so the piece's top-left
                        ' corner jumps under the pointer: with the pointer at (120, 80) in Panel1,
                        ' Location becomes (120, 80) whatever point of the piece was pressed.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        ' Only this branch calls the form's Refresh, which repaints the form and
                        ' its child controls before returning; the two edge branches leave
                        ' repainting to the normal handling of the Location change.
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same drag rules as triangle30_2. It writes into the shared formNewPos; a piece at
    ''' an edge steps from its own Top or Left.
    ''' </summary>
    Private Sub triangle30_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_3.MouseMoveEvent
        ' Raising happens on each event, so the piece the pointer last moved across stays on top
        ' once the pointer leaves it.
        triangle30_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The test reads the piece's Top as set by the previous event, not the pointer's
                ' position. Example: a free move to pointer Y of -30 first places Top at -30; only
                ' the next event takes this branch and steps it to -29.
                If triangle30_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Pointer Y is ignored here, so the piece climbs back at one pixel per event
                    ' however far down the pointer moves; from Top -3 it takes five events to
                    ' reach 2 and leave this branch.
                    formNewPos.Y = triangle30_3.Top + 1
                    triangle30_3.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle30_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: with Top 50 and Left 0, the piece moves to (1, pointer Y); at
                        ' Left 1 the next event gives Left 2, after which the free branch applies
                        ' again.
                        formNewPos.X = triangle30_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_3.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_3.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Bound through Handles to triangle30_4 alone; the handlers call none of each other and, as
    ''' WinForms events, run one at a time on the UI thread, so the shared fields are never written
    ''' by two handlers at once.
    ''' </summary>
    Private Sub triangle30_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_4.MouseMoveEvent
        triangle30_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Only the top and left edges are checked; nothing limits Right or Bottom, so the
                ' piece follows the pointer past Panel1's right and lower sides.
                If triangle30_4.Top <= 1 Then
                    ' MousePosition is in screen coordinates; PointToClient makes it relative to
                    ' Panel1, which lines up with Location when Panel1 is the piece's parent.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_4.Top + 1
                    triangle30_4.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle30_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle30_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_4.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_4.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        ' Refresh redraws the whole form, not just this piece, so each free-move
                        ' event repaints every visible control.
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The event's own coordinates in e are never read; every branch samples the cursor with
    ''' MousePosition instead, at the moment the handler runs.
    ''' </summary>
    Private Sub triangle30_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_5.MouseMoveEvent
        triangle30_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Corner case: with Top 0 and Left -10, only this branch runs, so Left jumps to
                ' the pointer X while Top steps to 1; the left step is not applied on the same
                ' event.
                If triangle30_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_5.Top + 1
                    triangle30_5.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle30_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle30_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_5.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' Location is assigned once per event with both coordinates, so the piece
                        ' moves in a single step rather than as separate horizontal and vertical
                        ' moves.
                        triangle30_5.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps no per-piece state of its own; a change to the edge rule or to the repaint must be
    ''' repeated in every handler to keep the pieces behaving alike.
    ''' </summary>
    Private Sub triangle30_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_6.MouseMoveEvent
        triangle30_6.BringToFront()
        If e.button = 1 Then
            ' Comparing with True gives the same result as testing the Boolean flag directly.
            If _mouseDown = True Then
                If triangle30_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_6.Top + 1
                    triangle30_6.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    ' Reached with Top 2 or more. Threshold 1 means Left values of 1, 0 or any
                    ' negative number all count as at the left edge.
                    If triangle30_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle30_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_6.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_6.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle31_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_1.MouseMoveEvent
        triangle31_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A Top of exactly 1 still enters this branch and becomes 2, so after stepping the
                ' piece rests at 2, one pixel beyond the threshold.
                If triangle31_1.Top <= 1 Then
                    ' Sampled inside the branch rather than once before the test; each of the
                    ' three branches reads it the same way.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_1.Top + 1
                    triangle31_1.Location = formnewpos
                    ' Written on every branch, including the edge steps, so formpos equals the
                    ' Location just assigned to this piece.
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle31_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle31_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_1.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_1.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle31_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_2.MouseMoveEvent
        ' The raise happens even when the later tests fail, so a right-button move or a move with
        ' _mouseDown False still changes the stacking order.
        triangle31_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle31_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_2.Top + 1
                    triangle31_2.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    ' Example: Top 40, Left -6, pointer at (15, 90): the piece moves to (-5, 90);
                    ' the pointer X of 15 plays no part until Left passes 1.
                    If triangle31_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle31_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle31_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_3.MouseMoveEvent
        triangle31_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example with the pointer kept at Panel1 Y -30: once Top is -30, each further
                ' event adds one until Top reaches 2, and the next event's free branch puts Top
                ' back at -30.
                If triangle31_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_3.Top + 1
                    triangle31_3.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle31_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle31_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_3.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        ' The only branch in which both coordinates come from the pointer.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_3.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle31_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_4.MouseMoveEvent
        triangle31_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Only triangle31_4's own Top decides the branch; other pieces' positions are not
                ' checked, so pieces can be dropped over one another.
                If triangle31_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_4.Top + 1
                    triangle31_4.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle31_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left + 1 is computed from the current Left before Location changes, so
                        ' the piece moves exactly one pixel right of where it stood.
                        formNewPos.X = triangle31_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_4.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_4.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Identical to the other handlers. The edge thresholds are one pixel past Panel1's top and left,
    ''' so a piece exactly one pixel inside still counts as at the edge.
    ''' </summary>
    Private Sub triangle31_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_5.MouseMoveEvent
        triangle31_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Checked first, so a piece past both edges is handled by the top rule; the left
                ' rule gets its turn only once Top has climbed to 2.
                If triangle31_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_5.Top + 1
                    triangle31_5.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle31_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle31_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_5.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        ' Client coordinates can be negative or larger than Panel1's size when the
                        ' pointer leaves the panel; they are used unclamped.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_5.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle31_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle31_6.MouseMoveEvent
        triangle31_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle31_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle31_6.Top + 1
                    triangle31_6.Location = formnewpos
                    formpos = formnewpos
                    ' mousecurrentpos takes the freshly sampled pointer, so it holds the cursor
                    ' position even on edge steps where the piece did not follow it on one axis.
                    mousecurrentpos = mousenewpos
                Else
                    If triangle31_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle31_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_6.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle31_6.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        ' Refresh paints before returning, so the cost of repainting the form is
                        ' paid on every free-move event of a drag.
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle32_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_1.MouseMoveEvent
        triangle32_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top is measured in the parent's client area, so a value of 1 or less means the
                ' piece sits at or above that area's top edge.
                If triangle32_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_1.Top + 1
                    triangle32_1.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle32_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The Y value is the pointer's even in this branch, so vertical dragging
                        ' stays responsive while the horizontal position crawls.
                        formNewPos.X = triangle32_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_1.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_1.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Identical to the other handlers. Edge steps continue from the piece's own Top or
    ''' Left.
    ''' </summary>
    Private Sub triangle32_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_2.MouseMoveEvent
        triangle32_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' From Top -2, four top steps bring Top to 2; Left follows the pointer X during
                ' them, so the left rule applies afterwards only if the pointer is still at X 1 or
                ' less.
                If triangle32_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_2.Top + 1
                    triangle32_2.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle32_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle32_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle32_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_3.MouseMoveEvent
        triangle32_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A drag that ends with Top at 0 or 1 leaves the piece there; the step happens
                ' only on a later move event, not on release.
                If triangle32_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_3.Top + 1
                    triangle32_3.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle32_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle32_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_3.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_3.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle32_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_4.MouseMoveEvent
        triangle32_4.BringToFront()
        ' Values other than exactly 1, including 0 for no button, end the handler after the raise.
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle32_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_4.Top + 1
                    triangle32_4.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    ' Both X and Y of the shared formNewPos are written in every branch before
                    ' Location is set, so no coordinate left by another piece's handler carries
                    ' into this move.
                    If triangle32_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle32_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_4.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_4.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle32_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_5.MouseMoveEvent
        triangle32_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Steps add up one pixel per event, so a piece at Top -9 needs eleven events to
                ' reach 2.
                If triangle32_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_5.Top + 1
                    triangle32_5.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle32_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle32_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_5.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        ' MouseNewPos is refreshed in every branch before it is copied, so
                        ' mousecurrentpos never keeps a pointer position from an earlier event.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_5.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Behaviour depends only on the piece's current Top and Left, the reported button and the
    ''' shared _mouseDown flag.
    ''' </summary>
    Private Sub triangle32_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle32_6.MouseMoveEvent
        triangle32_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle32_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle32_6.Top + 1
                    triangle32_6.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    ' An else-if chain: exactly one of the three placements runs per qualifying
                    ' event.
                    If triangle32_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle32_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_6.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle32_6.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle33_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_1.MouseMoveEvent
        triangle33_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle33_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_1.Top + 1
                    triangle33_1.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle33_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle33_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_1.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        ' Example: a 40-pixel-high piece at Top 100, pressed at its bottom edge
                        ' (Panel1 Y 139) and moved one pixel down, lands at Top 140 on the first
                        ' event.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_1.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub triangle33_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_2.MouseMoveEvent
        triangle33_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' When the top step applies, the piece's Left comes straight from the pointer, so
                ' horizontal dragging along the top edge stays free.
                If triangle33_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_2.Top + 1
                    triangle33_2.Location = formnewpos
                    formpos = formnewpos
                    mousecurrentpos = mousenewpos
                Else
                    If triangle33_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle33_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y

                        triangle33_2.Location = formnewpos
                        formpos = formnewpos
                        mousecurrentpos = mousenewpos
                        ' Final repaint of the free-move path; the edge paths return without it.
                        Refresh()

                    End If
                End If
            End If
        End If

    End Sub

End Class
