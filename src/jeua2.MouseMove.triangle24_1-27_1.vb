' Lets the user drag the triangle24_1 through triangle27_1 controls around Panel1 with the mouse,
' with one MouseMoveEvent handler per piece and the same steps in each. On every move event a
' handler first raises its piece above its siblings. Then, only while e.button equals 1 and the
' shared _mouseDown flag is True, it puts the piece's top-left corner at the pointer position
' converted into Panel1 client coordinates. A piece whose Top or Left is 1 or less is instead
' stepped one pixel inward on that axis, while the other axis still follows the pointer. The
' handlers share the fields formNewPos, formPos, MouseNewPos and MouseCurrentPos, so after each
' move these hold the values from whichever piece moved last.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    '' le point de départ des coordonnées de la souris

    '' le nouveau point des coordonnées de la souris

    '' Declares the variables you will be using to hold the X and Y coordinates of the form.
    '' Declares the variable we will use to know when the mouse button is down.
    '' Should the form be moved or not?

    Private Sub triangle24_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_1.MouseMoveEvent
        ' BringToFront runs before the button and _mouseDown tests, so a pointer that merely
        ' passes over this piece with no button held still raises it above the other controls
        ' sharing its parent.
        triangle24_1.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' The top test runs before the left test, so a piece in the top-left corner is
                ' only nudged downward and its X is still taken from the pointer. A Top of 1
                ' counts as at the edge and a Top of 2 does not.
                If triangle24_1.Top <= 1 Then
                    ' PointToClient turns the screen cursor position into Panel1 client
                    ' coordinates, and Location is measured in the parent's client coordinates, so
                    ' the two agree when the piece sits directly on Panel1.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes from the piece's own Top, not from the pointer, so each move
                    ' event near the top edge steps the piece down one pixel while X keeps
                    ' following the pointer. Example: the piece at (300, 0) and the pointer at
                    ' (320, 0) give a new Location of (320, 1).
                    formNewPos.Y = triangle24_1.Top + 1
                    ' Location sets X and Y in one assignment. Both parts of the shared formNewPos
                    ' were just written, so no value from an earlier piece's move carries into
                    ' this one.
                    triangle24_1.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by every handler in this class, so
                    ' after any move they hold the values of whichever piece moved last. None of
                    ' these handlers reads them back.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_1.Left <= 1 Then
                    ' The cursor is read again inside each branch, so every branch works from the
                    ' pointer position at the moment this handler runs rather than from the event
                    ' arguments.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This mirrors the top case: X is the piece's Left plus one and Y follows the
                    ' pointer. Example: the piece at (1, 300) and the pointer at (0, 330) give
                    ' (2, 330).
                    formNewPos.X = triangle24_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Away from both edges, the piece's top-left corner goes straight under the
                    ' pointer, so the grab offset is not kept. Example: grabbing the piece 20
                    ' pixels right of its corner with the pointer at (150, 80) still sets Location
                    ' to (150, 80), a 20-pixel jump to the right.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch calls Me.Refresh, which invalidates the form and redraws it
                    ' and its child controls at once. The two edge branches move the piece without
                    ' forcing that redraw.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle24_1 handler, applied to triangle24_2.
    ''' </summary>
    Private Sub triangle24_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_2.MouseMoveEvent
        ' Raising happens first and unconditionally, so where pieces overlap, the one that most
        ' recently received a move event is drawn above the others.
        triangle24_2.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' A negative Top also counts as at the edge. Example: a piece at Top -4 is stepped
                ' to -3, -2, -1, 0, 1 and then 2 over six move events, and only after that does
                ' the pointer take over Y again.
                If triangle24_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel downward step starts from this piece's own Top.
                    formNewPos.Y = triangle24_2.Top + 1
                    triangle24_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This branch is reached only when Top is 2 or more. A negative Left is
                    ' handled the same way, so a Left of -3 becomes an X of -2 on this event.
                    formNewPos.X = triangle24_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Example: with the pointer at (45, 210) in Panel1, the piece is placed at
                    ' (45, 210) whatever its previous Location was.
                    triangle24_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Handles clause ties this method to the single control triangle24_3, so move events from
    ''' the other pieces never reach it and each piece has its own handler.
    ''' </summary>
    Private Sub triangle24_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_3.MouseMoveEvent
        triangle24_3.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' Example: with the pointer held above the panel at Y -10 and Left above 1, a
                ' piece at Top 1 goes to 2 here. The next event takes the free-move branch and
                ' drops it to -10, and later events climb it back one pixel each until Top reaches
                ' 2, when the cycle repeats.
                If triangle24_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step down starts from this piece's own Top.
                    formNewPos.Y = triangle24_3.Top + 1
                    triangle24_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X ignores the pointer completely here. Example: a piece at (0, 120) with the
                    ' pointer at (40, 200) goes to (1, 200), so dragging rightward does not pull
                    ' it off the edge faster than one pixel per event.
                    formNewPos.X = triangle24_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Example: with the pointer at (300, 15), Location becomes (300, 15). Top 15
                    ' and Left 300 pass both edge tests, so the next event starts in this branch
                    ' again.
                    triangle24_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The button test is an equality with 1, so any other value in e.button skips the move
    ''' entirely. The piece has still been raised by then.
    ''' </summary>
    Private Sub triangle24_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_4.MouseMoveEvent
        triangle24_4.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' The pointer's Y is ignored in this branch. Example: at Top 1 with the pointer at
                ' (60, 90), the piece goes to (60, 2). On the next event Top 2 fails this test,
                ' and the free-move branch jumps it to (60, 90).
                If triangle24_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step down starts from this piece's own Top.
                    formNewPos.Y = triangle24_4.Top + 1
                    triangle24_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle24_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MouseNewPos is a shared field too, so it is overwritten by every handler and
                    ' holds only the conversion made in the current event.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' None of these handlers changes _mouseDown, so a drag runs only while its current value is
    ''' True. With it False, a move event only raises the piece.
    ''' </summary>
    Private Sub triangle24_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_5.MouseMoveEvent
        triangle24_5.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' Both edge tests read the piece's current Top and Left, so the branch taken
                ' depends on where the previous event left the piece, not on where the pointer is
                ' now.
                If triangle24_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_5.Top + 1
                    triangle24_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The step right starts from this piece's own Left.
                    formNewPos.X = triangle24_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is the same screen-to-Panel1 conversion as in the edge branches. The
                    ' shared result is stored before it is split into X and Y.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every handler repeats the same steps with its own control name, so a change to the drag
    ''' rules has to be made in each one the same way.
    ''' </summary>
    Private Sub triangle24_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_6.MouseMoveEvent
        triangle24_6.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' Example: with the pointer held left of the panel at X -15 and Top above 1, a
                ' piece at Left 1 goes to 2. The next event puts it at X -15 in the free-move
                ' branch, and it then climbs back one pixel per event.
                If triangle24_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_6.Top + 1
                    triangle24_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle24_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Only X is stepped here, and Y follows the pointer even above the panel.
                    ' Example: a piece at (1, 50) with the pointer at (0, -5) goes to (2, -5), and
                    ' on the next event Top -5 sends it into the top branch.
                    formNewPos.X = triangle24_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle24_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is called on Me, the whole form, rather than on Panel1 or the piece.
                    ' Each free move therefore redraws the form together with its child controls.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle25_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_1.MouseMoveEvent
        ' BringToFront only changes the piece's z-order among its parent's controls. A hover with
        ' no drag leaves Location unchanged.
        triangle25_1.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle25_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: at Top 0 with the pointer at (210, 400), X becomes 210 and Y
                    ' becomes 1, even though the pointer is far below.
                    formNewPos.X = MouseNewPos.X
                    ' The step down starts from this piece's own Top.
                    formNewPos.Y = triangle25_1.Top + 1
                    triangle25_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle25_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: the pointer at (5, 5) gives Location (5, 5). A Top and Left of 5
                    ' are past both edge tests, so the next event also lands in this branch.
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle25_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_2.MouseMoveEvent
        triangle25_2.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' The test is on the piece and not the pointer. A piece already at Top 1 therefore
                ' stays in this branch for one event even when the pointer is well inside the
                ' panel.
                If triangle25_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_2.Top + 1
                    triangle25_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: at Left -1 with the pointer at (300, 90), the piece goes to (0,
                    ' 90). It takes two more events to reach Left 2, and the event after that lets
                    ' X follow the pointer.
                    formNewPos.X = triangle25_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like every handler here, this one does nothing beyond raising the piece unless both the
    ''' e.button and _mouseDown tests pass.
    ''' </summary>
    Private Sub triangle25_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_3.MouseMoveEvent
        triangle25_3.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle25_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_3.Top + 1
                    triangle25_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With X stepped and Y taken from the pointer, a vertical drag along the left
                    ' edge still tracks the pointer on Y. Only horizontal movement is limited to
                    ' one pixel per event.
                    formNewPos.X = triangle25_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' e is the ActiveX control's own event-argument object, and its button field is compared with
    ''' the number 1 rather than with a Windows Forms button value.
    ''' </summary>
    Private Sub triangle25_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_4.MouseMoveEvent
        triangle25_4.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' Example: at Top 1 with the pointer at (80, -30), the piece goes to (80, 2). X
                ' follows the pointer while Y moves inward by one.
                If triangle25_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_4.Top + 1
                    triangle25_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle25_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The piece's new Location is the converted pointer position itself, with no
                    ' offset added.
                    triangle25_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each step names triangle25_5 directly. Renaming the piece therefore means updating every
    ''' line of this handler as well as its Handles clause.
    ''' </summary>
    Private Sub triangle25_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_5.MouseMoveEvent
        triangle25_5.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle25_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_5.Top + 1
                    triangle25_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: a piece at (1, 75) with the pointer at (-8, 140) goes to (2, 140).
                    formNewPos.X = triangle25_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Example: with the pointer at (120, 260), the piece is placed at (120, 260),
                    ' and formPos and MouseCurrentPos both end up holding that point.
                    triangle25_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle25_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_6.MouseMoveEvent
        ' A move event over this piece raises it even while another piece is being dragged,
        ' because the raise comes before any test.
        triangle25_6.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle25_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 is read before Location changes, so the step is measured from where
                    ' the previous event left the piece.
                    formNewPos.Y = triangle25_6.Top + 1
                    triangle25_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle25_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This branch is reached only when Top is at least 2, so the step here never
                    ' combines with the top-edge step on the same event.
                    formNewPos.X = triangle25_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle25_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle26_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_1.MouseMoveEvent
        ' The event fires repeatedly during a drag, so the edge branches move the piece one pixel
        ' per event rather than one pixel per drag.
        triangle26_1.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle26_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step down starts from this piece's own Top.
                    formNewPos.Y = triangle26_1.Top + 1
                    triangle26_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: a piece at (0, 30) with the pointer at (500, 35) goes to (1, 35).
                    formNewPos.X = triangle26_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' In this branch both coordinates come from the same converted point, so the
                    ' piece tracks the pointer exactly on both axes.
                    triangle26_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The structure matches the other handlers exactly: raise, test e.button, test _mouseDown,
    ''' then pick one of three placement branches.
    ''' </summary>
    Private Sub triangle26_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_2.MouseMoveEvent
        triangle26_2.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                ' Example: at Top 1 and Left 0, this test wins, so Y goes to 2 while X follows the
                ' pointer. The Left of 0 is only looked at on a later event.
                If triangle26_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_2.Top + 1
                    triangle26_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle26_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Example: with the pointer at (33, 33), Location becomes (33, 33).
                    triangle26_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only triangle24_3-style naming differs here. The handler is wired through Handles to
    ''' triangle26_3 alone.
    ''' </summary>
    Private Sub triangle26_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_3.MouseMoveEvent
        triangle26_3.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle26_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X is taken from the pointer here even when the pointer is left of the panel.
                    ' Example: with the pointer at (-20, 0) and Top 1, the piece goes to (-20, 2),
                    ' and a later event sends it to the left branch.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_3.Top + 1
                    triangle26_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: at Left 1 with the pointer at (-50, 60), the piece goes to (2, 60).
                    ' The pointer's own X plays no part.
                    formNewPos.X = triangle26_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle26_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_4.MouseMoveEvent
        ' Hovering raises the piece even when _mouseDown is False, so the drawing order of the
        ' pieces can change without any of them moving.
        triangle26_4.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle26_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: at Top 1 with the pointer at (140, 1), the piece goes to (140, 2).
                    formNewPos.Y = triangle26_4.Top + 1
                    triangle26_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle26_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The piece's corner lands on the pointer, so a pointer at (0, 0) would place
                    ' it at (0, 0). The next event would then take the top branch and step it
                    ' down.
                    triangle26_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle26_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_5.MouseMoveEvent
        ' e.button must equal exactly 1 for this handler to place the piece.
        triangle26_5.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle26_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: at Top -1 the piece goes to Top 0 and stays in this branch on the
                    ' next event, which moves it to 1.
                    formNewPos.Y = triangle26_5.Top + 1
                    triangle26_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: at Left 0 with the pointer at (10, 95), the piece goes to (1, 95),
                    ' then to (2, 95 or wherever the pointer is) on the next event.
                    formNewPos.X = triangle26_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle26_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_6.MouseMoveEvent
        ' The same shared fields are written here as in every other handler, so they always
        ' reflect the last piece handled.
        triangle26_6.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle26_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: a piece at (400, 1) with the pointer at (410, 25) goes to (410, 2).
                    formNewPos.Y = triangle26_6.Top + 1
                    triangle26_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle26_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle26_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes straight from the converted pointer, so it can be negative when the
                    ' pointer is above the panel. The next event then runs the top branch.
                    formNewPos.Y = MouseNewPos.Y
                    triangle26_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle27_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_1.MouseMoveEvent
        ' This is the last piece handled in this file, and it follows the same three-branch
        ' placement as the others.
        triangle27_1.BringToFront()
        '' Checks if the mouse button is pressed
        If e.button = 1 Then
            '' Check if the _mouseDown variable is true
            If _mouseDown Then
                If triangle27_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: at Top 0 with the pointer at (90, 500), the piece goes to (90, 1),
                    ' then to (90, 2) on the next event, and after that it follows the pointer.
                    formNewPos.Y = triangle27_1.Top + 1
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The step right starts from this piece's own Left. Example: at Left 1 this
                    ' piece goes to X = 2.
                    formNewPos.X = triangle27_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in each handler, only this free-move branch forces the form to redraw
                    ' immediately.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
