' Moves triangle pieces inside Panel1 as the pointer drags them. Each of the nineteen handlers
' raises its piece above its siblings. It then places the piece from the pointer's position,
' converted into Panel1's coordinates, but only while the left button is held and the form's
' _mouseDown flag is set. Every handler applies the same three-way rule, tested in order. A piece
' whose Top is at most 1 gets its Y nudged one pixel down. Otherwise, one whose Left is at most 1
' gets its X nudged one pixel right; otherwise both coordinates follow the pointer and the form is
' refreshed. All handlers write the same form-level fields MouseNewPos, formNewPos, formPos and
' MouseCurrentPos, and they read _mouseDown without ever changing it.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drags triangle20_6 while the left button is held. The piece follows the pointer freely,
    ''' except within one pixel of the board's top or left edge, where it is pushed one pixel
    ''' inward per event instead.
    ''' </summary>
    Private Sub triangle20_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_6.MouseMoveEvent
        ' Raising the piece comes before the button test, so every move over triangle20_6, even
        ' with no button pressed, puts it above overlapping siblings, and a piece being dragged
        ' stays drawn over the ones it crosses.
        triangle20_6.BringToFront()
        ' Only an exact button value of 1 lets the move through. Where the control reports held
        ' buttons as a summed value, left plus right gives 3 and fails this test, so the piece
        ' does not follow a two-button drag.
        If e.button = 1 Then
            ' _mouseDown is a form-level flag that this handler reads but never sets; while it is
            ' False, a left-button move only raises the piece.
            If _mouseDown Then
                ' The piece's Top is measured inside its parent, so the parent's top edge is at 0.
                ' This band holds for any piece Top up to 1.
                If triangle20_6.Top <= 1 Then
                    ' Control.MousePosition is in screen coordinates. It is converted to Panel1's,
                    ' those of the piece's Location, so the piece's top-left corner, not the point
                    ' that was grabbed, lands on the pointer.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' In the top band the height does not follow the pointer. It is the piece's
                    ' own Top plus one, so each move event pushes the piece one pixel further
                    ' down. With Top at 0 the piece goes to Y 1, then 2 on the next
                    ' event, while X still tracks the pointer.
                    formNewPos.Y = triangle20_6.Top + 1
                    ' Location takes the whole formNewPos point, and formNewPos is shared by every
                    ' handler here, so both of its coordinates are written on every branch before
                    ' this assignment.
                    triangle20_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by all nineteen handlers, so after
                    ' any drag step they describe whichever piece moved last, not necessarily
                    ' triangle20_6.
                    formPos = formNewPos
                    ' MouseCurrentPos takes the converted pointer position even though Y was not
                    ' taken from it, so in this band it can differ from the piece's corner: with
                    ' the pointer at Y 40 and the piece moved to Y 1, 40 is stored here.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' In the left band X is the piece's own Left plus one and Y tracks the
                    ' pointer. From X 0 the piece goes to 1, then 2, one pixel per move event.
                    formNewPos.X = triangle20_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    ' Here the stored pointer X can differ from the piece's X: with the pointer at
                    ' X 30 and the piece nudged to X 1, MouseCurrentPos.X still holds 30.
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Away from both limits, the piece's top-left corner is placed at the
                    ' pointer's position inside the piece's parent on every move event.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free-moving branch calls Refresh, which repaints the form and its
                    ' child controls at once; the two edge branches leave the repaint to whatever
                    ' the Location change itself causes.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle20_6, applied to triangle21_1. It uses the same shared position
    ''' fields; its nudges start from its own Top and Left.
    ''' </summary>
    Private Sub triangle21_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_1.MouseMoveEvent
        triangle21_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The top limit compares the piece's Top inside Panel1 with Panel1's top edge
                ' plus one.
                If triangle21_1.Top <= 1 Then
                    ' Because the top test comes first, a piece in the top-left corner, with Top
                    ' and Left both at most 1, is handled here. Only its Y is nudged, while X
                    ' follows the pointer.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y is one more than this piece's own Top.
                    formNewPos.Y = triangle21_1.Top + 1
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_1.Left <= 1 Then
                    ' This branch is reached only when Top is above 1, so left-edge nudging begins
                    ' once the piece has cleared the top band.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The new X is one more than this piece's own Left.
                    formNewPos.X = triangle21_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules for triangle21_2. Start from the corner (0, 0) with the pointer at Panel1 X
    ''' 0, Y 50. The first event gives (0, 1) and the second (0, 2). On the third, Top is now 2, so
    ''' it falls to the left band and gives (1, 50).
    ''' </summary>
    Private Sub triangle21_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_2.MouseMoveEvent
        triangle21_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle21_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_2.Top + 1
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Continuing the example above, (1, 50) becomes (2, 50) on the next event. On
                    ' the one after that, Left is now 2, so the branch is free and puts the piece
                    ' back at the pointer, X 0.
                    formNewPos.X = triangle21_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle21_3. The bands are open below, so a negative Top also counts: a
    ''' piece at Top -5 climbs to -4, -3 and on, one pixel per event, and needs seven events to
    ''' reach 2 and move freely again.
    ''' </summary>
    Private Sub triangle21_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_3.MouseMoveEvent
        triangle21_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle21_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_3.Top + 1
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A negative Left behaves the same way, rising by one per event toward 2 while
                    ' Y keeps following the pointer.
                    formNewPos.X = triangle21_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle21_4. PointToClient gives negative values when the pointer is above
    ''' or left of Panel1, and the free branch places the piece there as is. With the pointer at
    ''' Panel1 X -20 and Top staying above 1, the next events take the left branch and Left climbs
    ''' -19, -18 and on, reaching 2 after 22 events.
    ''' </summary>
    Private Sub triangle21_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_4.MouseMoveEvent
        triangle21_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle21_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_4.Top + 1
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle21_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Nothing in this branch limits the coordinates, so the piece lands exactly on
                    ' the converted pointer position, whether negative or beyond Panel1's size.
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle21_5. Every branch writes both formNewPos.X and formNewPos.Y before
    ''' the Location is set, so values another piece's handler left in this shared field never reach
    ''' triangle21_5.
    ''' </summary>
    Private Sub triangle21_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_5.MouseMoveEvent
        triangle21_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle21_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The nudge reads Top from triangle21_5 itself, not from formPos, so it starts
                    ' from where this piece really is even when the shared fields were last
                    ' written for another piece.
                    formNewPos.Y = triangle21_5.Top + 1
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle21_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle21_6. Refresh appears only in the free branch, so steps taken inside
    ''' the top or left band move the piece without forcing an immediate repaint of the whole form.
    ''' </summary>
    Private Sub triangle21_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_6.MouseMoveEvent
        triangle21_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle21_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_6.Top + 1
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle21_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs after formPos and MouseCurrentPos are updated, so any painting
                    ' code that reads them during this repaint sees the new values.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle22_1. The sender argument is not read; the piece is named directly in
    ''' the body, so wiring another piece to this handler through its Handles clause would still
    ''' move triangle22_1.
    ''' </summary>
    Private Sub triangle22_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_1.MouseMoveEvent
        triangle22_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle22_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is a fixed one pixel, however far the pointer moved since the last
                    ' event, so a fast upward drag near the top still lowers the piece by only 1.
                    formNewPos.Y = triangle22_1.Top + 1
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle22_2. Only the top and left edges have bands; nothing compares the
    ''' piece with Panel1's width or height, so on the right and bottom the pointer alone decides
    ''' where the piece goes.
    ''' </summary>
    Private Sub triangle22_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_2.MouseMoveEvent
        triangle22_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle22_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_2.Top + 1
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle22_3. The limit 1 is inclusive: Top 1 is still nudged, to 2, while
    ''' Top 2 is left to the pointer. The same holds for Left.
    ''' </summary>
    Private Sub triangle22_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_3.MouseMoveEvent
        triangle22_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle22_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_3.Top + 1
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle22_4. The pointer is converted again in every branch, even where one
    ''' of its coordinates is dropped, so MouseCurrentPos holds the real pointer position in Panel1
    ''' rather than the piece's corner.
    ''' </summary>
    Private Sub triangle22_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_4.MouseMoveEvent
        triangle22_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle22_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_4.Top + 1
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_4.Left + 1
                    ' In the left band only this Y comes from the pointer, so vertical dragging
                    ' continues normally while the piece is held near the left edge.
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle22_5. The position comes from Control.MousePosition, read when the
    ''' handler runs, and not from e, whose only member read here is button.
    ''' </summary>
    Private Sub triangle22_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_5.MouseMoveEvent
        triangle22_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle22_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_5.Top + 1
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle22_6. The edge nudge advances only when a move event arrives and adds
    ''' one pixel per event, so how long a piece stays in a band depends on how many move events the
    ''' pointer produces there.
    ''' </summary>
    Private Sub triangle22_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_6.MouseMoveEvent
        triangle22_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle22_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_6.Top + 1
                    triangle22_6.Location = formNewPos
                    ' formPos takes the placed corner, not the pointer. With the piece at Top 0
                    ' and the pointer at (30, 40), formPos gets (30, 1) while MouseCurrentPos gets
                    ' (30, 40).
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle22_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle23_1. Take a pointer held at Panel1 Y 0 with Left above 1. From Top 0
    ''' the piece goes to Y 1, then 2. The next event is free and returns it to Y 0, so it repeats
    ''' 0, 1, 2, 0 while the pointer stays there.
    ''' </summary>
    Private Sub triangle23_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_1.MouseMoveEvent
        triangle23_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle23_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The value read here is this piece's Top before the assignment below, so one
                    ' event raises it by exactly 1.
                    formNewPos.Y = triangle23_1.Top + 1
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle23_2. The left band cycles the same way: with the pointer at Panel1 X
    ''' 0 and Top above 1, Left goes 0, 1, 2, then the free branch puts it back at 0.
    ''' </summary>
    Private Sub triangle23_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_2.MouseMoveEvent
        triangle23_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle23_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_2.Top + 1
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left is read before the new Location is assigned, so X grows by exactly one
                    ' per event in this band.
                    formNewPos.X = triangle23_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle23_3. Take the pointer resting at Panel1 (0, 0) with the piece at the
    ''' corner. The steps run (0, 1), (0, 2), then (1, 0) from the left band. Then Top 0 brings it
    ''' back to the top band at (0, 1), and the three positions repeat.
    ''' </summary>
    Private Sub triangle23_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_3.MouseMoveEvent
        triangle23_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle23_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_3.Top + 1
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle23_4. MouseNewPos is shared too and is overwritten at the start of
    ''' every branch, so no handler depends on a value another piece's handler left in it.
    ''' </summary>
    Private Sub triangle23_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_4.MouseMoveEvent
        triangle23_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle23_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_4.Top + 1
                    triangle23_4.Location = formNewPos
                    ' In the top and left bands formPos and the piece's Location agree, but
                    ' MouseCurrentPos can disagree with both, as the band drops one pointer
                    ' coordinate.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle23_5. In the free branch the Location is set before Refresh; removing
    ''' the Refresh would change only when the form repaints, not where the piece is placed.
    ''' </summary>
    Private Sub triangle23_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_5.MouseMoveEvent
        triangle23_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle23_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_5.Top + 1
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form, not just Panel1, so every control on the form is
                    ' redrawn on each free drag step.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules for triangle23_6, the last of the nineteen handlers. They share no helper, so any
    ''' change to the band limit, the one-pixel step or the Refresh has to be repeated in each of
    ''' them.
    ''' </summary>
    Private Sub triangle23_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_6.MouseMoveEvent
        triangle23_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle23_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_6.Top + 1
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle23_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The piece's top-left corner, not the grabbed point, is placed on the
                    ' pointer, so a drag that starts inside the piece makes it jump by the grab
                    ' offset on the first event.
                    triangle23_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
End Class
