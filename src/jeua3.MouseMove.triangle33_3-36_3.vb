' Lets the user drag nineteen picture controls inside Panel1, one MouseMoveEvent handler per
' control, each holding the same logic. On each move the handler raises its control in z-order,
' and then moves it only when the event's button value is 1 and the form's shared _mouseDown flag
' is set. The pointer is read with MousePosition and converted to Panel1 client coordinates. A
' control whose Top is at most 1 gets the pointer's X and steps down one pixel. Otherwise a
' control whose Left is at most 1 gets the pointer's Y and steps right one pixel, and any other
' control moves its top-left corner to the pointer and the form is repainted. All handlers write
' the shared fields formNewPos, formPos and MouseCurrentPos and read _mouseDown without changing
' it.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for every pointer move that triangle33_3 reports, whether or not a button is down. From
    ''' e only the button value is used; the position comes from MousePosition instead.
    ''' </summary>
    Private Sub triangle33_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_3.MouseMoveEvent
        ' The piece is raised before any test, so just hovering over triangle33_3 draws it above
        ' overlapping pieces on every move event.
        triangle33_3.BringToFront()
        Dim posSouris As New Point
        ' Only a button value of exactly 1 drags. Any other value leaves the piece where it is,
        ' apart from the z-order change above.
        If e.button = 1 Then
            If _mouseDown Then
                ' The order of the tests matters. A piece in the top-left corner, with Top and
                ' Left both at most 1, takes this top-edge branch, so its Left is not pushed right
                ' on that event. For example, Top 0 and Left 0 give the new location (pointer X,
                ' 1).
                If triangle33_3.Top <= 1 Then
                    ' MousePosition gives screen coordinates at the moment the handler runs.
                    ' PointToClient turns them into Panel1 client coordinates, so the new location
                    ' is measured from Panel1's top-left client corner.
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    ' Adds one pixel on each move event while this branch applies. For example,
                    ' with the piece's Top at 0, two move events near the top give Y = 1 and
                    ' 2, while X follows the pointer.
                    formNewPos.Y = triangle33_3.Top + 1
                    triangle33_3.Location = formNewPos

                    ' formPos and MouseCurrentPos are written on every branch but never read by
                    ' these handlers. Because all nineteen handlers share them, they hold whatever
                    ' the last moved piece stored.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    ' Mirror of the top-edge step. X grows by one pixel on each move event,
                    ' starting from the piece's own Left, while Y follows the pointer.
                    formNewPos.X = triangle33_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    ' The piece's top-left corner is placed at the value returned by
                    ' MousePosition, converted to Panel1's coordinates. No offset between the pointer
                    ' and the corner of the piece is kept.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this free-movement branch repaints the whole form at once. The two edge
                    ' branches rely on the Location change alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle33_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_4.MouseMoveEvent
        triangle33_4.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                ' A negative Top also lands here. If the pointer was dragged above Panel1 and the
                ' free branch set Top to -20, later events add one pixel each: -19, -18 and so on.
                ' It takes 21 events to reach 1, and the 22nd moves the piece to 2, after which
                ' this branch no longer applies.
                If triangle33_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    ' Y comes from the piece, not the pointer, so vertical pointer movement is
                    ' ignored entirely while this branch applies.
                    formNewPos.Y = triangle33_4.Top + 1
                    triangle33_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle33_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle33_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_5.MouseMoveEvent
        triangle33_5.BringToFront()
        Dim posSouris As New Point
        ' A drag needs two conditions at once: this event's button value and the form-wide
        ' _mouseDown flag, which these handlers read but never change. If either fails, only the
        ' z-order is touched.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle33_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    ' formNewPos is one shared Point field. Setting both X and Y before assigning
                    ' Location, on every branch, keeps a coordinate left by another piece's
                    ' handler out of this one.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_5.Top + 1
                    ' Assigning Location copies the Point structure, so later changes to
                    ' formNewPos by any handler do not move triangle33_5.
                    triangle33_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle33_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Only the top and left edges get special handling. A pointer beyond the right
                    ' or bottom of Panel1 places the piece's corner there unchanged.
                    triangle33_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle33_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_6.MouseMoveEvent
        triangle33_6.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                ' With Top at 1 and the pointer at (80, 40) in Panel1, the location becomes (80,
                ' 2). On the next event Top is 2, so the left test or the free branch decides
                ' instead, and the piece jumps to the pointer's Y.
                If triangle33_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_6.Top + 1
                    triangle33_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle33_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and its children and repaints them immediately,
                    ' so the area the piece just left is redrawn before the next move event is
                    ' handled.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same logic as the triangle33_3 handler, bound to triangle34_1. A change to the drag rules
    ''' must be repeated in each of the nineteen handlers to keep the pieces behaving alike.
    ''' </summary>
    Private Sub triangle34_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_1.MouseMoveEvent
        triangle34_1.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_1.Top <= 1 Then
                    ' The event's own coordinates are not used. The pointer is read again here, so
                    ' if it moved between the event being raised and being handled, the piece
                    ' follows the newer position.
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_1.Top + 1
                    ' In this branch the piece still follows the pointer's X, even below 2. A
                    ' piece on the top edge can therefore slide past the left side, and once its
                    ' Top clears 1 the left-edge branch steps it back.
                    triangle34_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle34_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle34_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_2.MouseMoveEvent
        triangle34_2.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                ' Top and Left are read from triangle34_2 before it moves, so each decision
                ' depends on where the piece is, not where the pointer is. A pointer far below the
                ' top edge still gets only the one-pixel step while the piece's Top is at most 1.
                If triangle34_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_2.Top + 1
                    triangle34_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    ' Starting from Left -3, the piece goes to -2, -1, 0, 1 and 2 over five
                    ' events, while its Y tracks the pointer on each of them.
                    formNewPos.X = triangle34_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle34_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_3.MouseMoveEvent
        triangle34_3.BringToFront()
        Dim posSouris As New Point
        ' Move events with a button value other than 1 still run the raising step above but stop
        ' here, leaving the piece in place.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_3.Top + 1
                    triangle34_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle34_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This branch needs Top and Left both at least 2. Any piece inside the panel
                    ' away from those two edges moves straight to the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle34_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_4.MouseMoveEvent
        ' Calling BringToFront on every move changes the child order of the piece's parent on each
        ' event. Among overlapping pieces, the last one the pointer moved over is drawn on top.
        triangle34_4.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_4.Top + 1
                    triangle34_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle34_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_4.Location = formNewPos

                    ' Both stored values are equal here, since formPos and MouseCurrentPos receive
                    ' the same Panel1 point. In the edge branches, one coordinate of formPos comes
                    ' from the piece instead.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle34_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_5.MouseMoveEvent
        triangle34_5.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_5.Top <= 1 Then
                    ' PointToClient subtracts Panel1's screen origin. With Panel1's client area
                    ' starting at screen (200, 150) and the pointer at (260, 151), MouseNewPos is
                    ' (60, 1).
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_5.Top + 1
                    triangle34_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle34_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    ' Negative values pass through unchanged. A pointer left of Panel1 at client X
                    ' -15 puts the piece at Left -15, and if its Top is at least 2, the next event
                    ' takes the left-edge branch.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle34_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_6.MouseMoveEvent
        triangle34_6.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                ' Because the step is computed from the current Top, the piece climbs back one
                ' pixel per event however fast the pointer moves. Fast and slow drags differ only
                ' in how many events are raised.
                If triangle34_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_6.Top + 1
                    triangle34_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle34_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle35_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_1.MouseMoveEvent
        triangle35_1.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle35_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_1.Top + 1
                    triangle35_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    ' X grows from the piece's Left, never from the pointer, so dragging further
                    ' left while this branch applies does not move the piece further out.
                    formNewPos.X = triangle35_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle35_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_2.MouseMoveEvent
        triangle35_2.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                ' A piece at Top 0 and Left -10 is handled here first. Its Left follows the
                ' pointer's X and is not pushed right until Top has grown past 1.
                If triangle35_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_2.Top + 1
                    triangle35_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle35_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle35_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_3.MouseMoveEvent
        triangle35_3.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle35_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_3.Top + 1
                    ' The new Y is the old Top plus one: with Top -1 it becomes 0, and with Top 1
                    ' it becomes 2, which ends this branch.
                    triangle35_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle35_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle35_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_4.MouseMoveEvent
        triangle35_4.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle35_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_4.Top + 1
                    triangle35_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle35_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    ' Coming from (50, 50), a pointer read at (0, 0) puts the piece at (0, 0)
                    ' here. The following event then takes the top-edge branch and sets (pointer
                    ' X, 1).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' sender is ignored. The handler names triangle35_5 directly, so it moves only that control
    ''' whatever event it is attached to.
    ''' </summary>
    Private Sub triangle35_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_5.MouseMoveEvent
        triangle35_5.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle35_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_5.Top + 1
                    triangle35_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle35_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle35_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_6.MouseMoveEvent
        triangle35_6.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                ' With Top -2 and Left -2, this branch runs four times, giving Y of -1, 0, 1 and 2
                ' while X follows the pointer. After that, the left-edge branch steps X right if
                ' the pointer is still at or left of 1.
                If triangle35_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_6.Top + 1
                    triangle35_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle35_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle36_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_1.MouseMoveEvent
        triangle36_1.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle36_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_1.Top + 1
                    triangle36_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle36_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh redraws the whole form, not only Panel1, on each free-branch move
                    ' event, so the cost of a drag grows with everything the form contains.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle36_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_2.MouseMoveEvent
        triangle36_2.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 still counts as the edge. The piece must reach Top 2 before
                ' the pointer's Y controls it again.
                If triangle36_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_2.Top + 1
                    triangle36_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_2.Left <= 1 Then
                    ' A Left of exactly 1 still counts as the edge. The next event gives Left 2,
                    ' and only then does the free branch take over.
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle36_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle36_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_3.MouseMoveEvent
        triangle36_3.BringToFront()
        Dim posSouris As New Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle36_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_3.Top + 1
                    triangle36_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = triangle36_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_3.Location = formNewPos

                    ' The last write to the shared fields comes from whichever handler ran most
                    ' recently. After triangle36_3 is dragged, they describe this piece until
                    ' another one moves.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
