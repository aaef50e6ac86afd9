' Lets the user drag the triangle pieces around Panel1, with one MouseMove handler per piece from
' triangle27_2 to triangle30_2, each with the same body. Each handler first raises its piece in
' the z-order. It then acts only when the event's button value is 1 and the shared _mouseDown flag
' is set, and places the piece's top-left corner at the cursor point converted to Panel1 client
' coordinates. A piece whose Top or Left is 1 or less is pushed back inward by one pixel per event
' on that axis instead. Each move writes the shared formNewPos, formPos and MouseCurrentPos
' fields, so whichever handler ran last owns their values.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region "Déplacement"

    ''' <summary>
    ''' Runs on each move event from triangle27_2. The event's own coordinates are never read; the
    ''' new position comes from the shared MousePosition property. The only effects are the piece's
    ''' Location, its z-order, the shared fields written in each branch and, in the free branch, a
    ''' repaint.
    ''' </summary>
    Private Sub triangle27_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_2.MouseMoveEvent
        ' This runs before any button check, so hovering over the piece with no button held still
        ' lifts it above the pieces it overlaps within its parent.
        Me.triangle27_2.BringToFront()
        ' Only a button value of exactly 1 starts a drag. An event that reports any other value,
        ' including 1 combined with another button, leaves the piece where it is.
        If e.button = 1 Then
            ' These handlers read _mouseDown but never write it. Both this flag and the button
            ' test must hold, so a move with the button down and the flag false changes only the
            ' z-order.
            If _mouseDown = True Then
                ' This compares the piece's Top with Panel1's top edge plus one. Because this
                ' test comes first, a piece meeting both edge tests gets only the vertical nudge,
                ' and its X still follows the cursor.
                If triangle27_2.Top <= 1 Then
                    ' MousePosition is in screen coordinates, and PointToClient turns it into
                    ' Panel1 client coordinates. Those match Location only while the piece's
                    ' parent is Panel1. With Panel1's client origin at screen (100, 80) and the
                    ' cursor at screen (330, 80), this gives (230, 0).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y steps down one pixel from the piece's own Top instead of following
                    ' the cursor. With the piece at (200, 0) and the cursor at (230, 0), the
                    ' piece goes to (230, 1). Each further move event while the test still holds
                    ' adds another pixel.
                    formNewPos.Y = triangle27_2.Top + 1
                    triangle27_2.Location = formNewPos
                    ' formPos and MouseCurrentPos are written in every branch. After any drag step
                    ' they hold the latest placement and the cursor point behind it, whichever
                    ' piece moved last.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle27_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X steps right one pixel from the piece's own Left while Y follows
                        ' the cursor. With the piece at (1, 120) and the cursor at (0, 140), the
                        ' piece goes to (2, 140).
                        formNewPos.X = triangle27_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The cursor point becomes the piece's top-left corner, not the point
                        ' where the piece was grabbed. A piece grabbed 20 pixels inside its edge
                        ' therefore shifts by that offset on the first move.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the form and its children at once, and only this free
                        ' branch calls it. The two edge branches rely on whatever repaint the
                        ' Location change alone causes.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle27_3. A change to that rule must be repeated in each
    ''' handler for the pieces to keep behaving alike.
    ''' </summary>
    Private Sub triangle27_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_3.MouseMoveEvent
        Me.triangle27_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A Top of 1, 0 or any negative value takes this branch. A piece at Top -5 comes
                ' back to -4, then -3, one pixel per move event. Once Top reaches 2, the next
                ' event follows the cursor again and may put the piece back at the edge.
                If triangle27_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y ignores the cursor's vertical position entirely. Dragging further
                    ' up while the piece is at the edge still moves it one pixel down.
                    formNewPos.Y = triangle27_3.Top + 1
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This test is reached only when Top is at least 2. So a corner piece goes
                    ' through the vertical nudge first and the horizontal nudge on later events.
                    If triangle27_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle27_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The repaint comes after Location and the shared fields are updated, so
                        ' the redrawn form shows the piece at its new place.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle27_4.
    ''' </summary>
    Private Sub triangle27_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_4.MouseMoveEvent
        Me.triangle27_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece in the top-left corner at (0, 0), with the cursor at (15, -4), goes to
                ' (15, 1). X follows the cursor even when that is far from the left edge, and the
                ' Left test waits until Top has passed 1.
                If triangle27_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_4.Top + 1
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle27_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The nudge starts from the piece's current Left, not from the cursor.
                        ' With Left at -3, X becomes -2 on this event however far left the cursor
                        ' has gone.
                        formNewPos.X = triangle27_4.Left + 1
                        ' Y still follows the cursor here, so the piece can slide up and down
                        ' along the left edge while each event moves it one pixel right.
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle27_5.
    ''' </summary>
    Private Sub triangle27_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_5.MouseMoveEvent
        Me.triangle27_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle27_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' In the top-edge branch X keeps tracking the cursor. The piece can be dragged
                    ' sideways along the edge, including past the left edge, while each event
                    ' pulls it one pixel lower.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_5.Top + 1
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Left values of 1, 0 or below pick this branch. Left 2 already counts as
                    ' clear of the edge and falls through to free movement.
                    If triangle27_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle27_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The free branch repaints on each event that reaches it. A long drag
                        ' across the panel therefore redraws the whole form once per move event.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle27_6.
    ''' </summary>
    Private Sub triangle27_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_6.MouseMoveEvent
        Me.triangle27_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Case by case: a piece at (2, 2) passes both edge tests and follows the cursor.
                ' At (2, 1) the vertical nudge gives Y 2. At (1, 2) the horizontal nudge gives X
                ' 2. At (1, 1) only the vertical nudge runs, giving Y 2 with X taken from the
                ' cursor.
                If triangle27_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_6.Top + 1
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle27_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle27_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        ' Both coordinates of the shared formNewPos are set in every branch. No X
                        ' or Y left over from another piece's handler carries into this placement.
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle28_1.
    ''' </summary>
    Private Sub triangle28_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_1.MouseMoveEvent
        Me.triangle28_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle28_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The nudge depends on the number of move events, not on the cursor's
                    ' distance. Starting from Top -8, ten events in this branch bring the piece to
                    ' 2, wherever the cursor is vertically.
                    formNewPos.Y = triangle28_1.Top + 1
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle28_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle28_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' This repaint covers the whole form, not just the area the piece left and
                        ' entered.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle28_2.
    ''' </summary>
    Private Sub triangle28_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_2.MouseMoveEvent
        Me.triangle28_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle28_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_2.Top + 1
                    ' Setting Location moves the piece on both axes in one assignment instead of
                    ' through Top and Left separately.
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle28_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Here the piece's Left is 1 or less and its Top is at least 2. A piece at
                        ' (-1, 60), with the cursor at (-7, 75), lands at (0, 75).
                        formNewPos.X = triangle28_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle28_3.
    ''' </summary>
    Private Sub triangle28_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_3.MouseMoveEvent
        Me.triangle28_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle28_3.Top <= 1 Then
                    ' The cursor is read fresh in each branch rather than once before the tests.
                    ' So each branch uses the position at the moment the event is handled.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_3.Top + 1
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Only values of 1 or less count as the edge. There is no matching test
                    ' against Panel1's right or bottom side, so those coordinates follow the
                    ' cursor without limit.
                    If triangle28_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle28_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle28_4.
    ''' </summary>
    Private Sub triangle28_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_4.MouseMoveEvent
        Me.triangle28_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle28_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A drag that keeps the piece at Top 0 and the cursor moving gives Tops of 1
                    ' and then 2 on two successive events. After that the free branch takes over.
                    formNewPos.Y = triangle28_4.Top + 1
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle28_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle28_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_4.Location = formNewPos
                        formPos = formNewPos
                        ' MouseCurrentPos is stored in Panel1 client coordinates, the same space
                        ' as the piece's Location.
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle28_5.
    ''' </summary>
    Private Sub triangle28_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_5.MouseMoveEvent
        Me.triangle28_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle28_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The vertical nudge never lowers Y below the piece's current Top. Each event
                    ' here raises Top by exactly one.
                    formNewPos.Y = triangle28_5.Top + 1
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle28_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' With Left at 1 the new X is 2, so the next event no longer takes this
                        ' branch unless the cursor drags the piece back.
                        formNewPos.X = triangle28_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle28_6.
    ''' </summary>
    Private Sub triangle28_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_6.MouseMoveEvent
        Me.triangle28_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' If the cursor leaves Panel1 above its top edge, the converted Y is negative.
                ' That Y is not used here, because this branch takes Y from the piece's Top.
                If triangle28_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_6.Top + 1
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle28_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle28_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle28_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The z-order was already raised at the start of the handler, so this
                        ' repaint draws the moved piece above the others it now overlaps.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle29_1.
    ''' </summary>
    Private Sub triangle29_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_1.MouseMoveEvent
        Me.triangle29_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle29_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Only the Y from the piece's own Top is trusted here. X comes from the
                    ' cursor, so a cursor at Panel1 X 400 puts the piece's left side at 400 even
                    ' while it is being nudged down.
                    formNewPos.Y = triangle29_1.Top + 1
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle29_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' This horizontal nudge never runs in the same event as the vertical one,
                        ' because the Top test sits in the outer If.
                        formNewPos.X = triangle29_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle29_2.
    ''' </summary>
    Private Sub triangle29_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_2.MouseMoveEvent
        Me.triangle29_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle29_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 1 still counts as the edge, so a piece resting at Top 1 moves to 2 on
                    ' its next drag event before it can follow the cursor freely.
                    formNewPos.Y = triangle29_2.Top + 1
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle29_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle29_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' The free branch is the only place where both coordinates come from the
                        ' cursor, and the only one that forces a repaint.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle29_3.
    ''' </summary>
    Private Sub triangle29_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_3.MouseMoveEvent
        Me.triangle29_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle29_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because the vertical test comes first, a piece at (-10, -10) first climbs
                    ' back to Y 2 one pixel at a time. Only then can the horizontal nudge act on
                    ' its Left.
                    formNewPos.Y = triangle29_3.Top + 1
                    triangle29_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle29_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left is read from the piece before Location is set. Each event therefore
                        ' adds exactly one pixel to the value the previous event left.
                        formNewPos.X = triangle29_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle29_4.
    ''' </summary>
    Private Sub triangle29_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_4.MouseMoveEvent
        Me.triangle29_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle29_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A piece dropped with Top 0 stays there after the drag ends. The nudge runs
                    ' only inside this handler, while the button test and the flag both hold.
                    formNewPos.Y = triangle29_4.Top + 1
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle29_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle29_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_4.Location = formNewPos
                        formPos = formNewPos
                        ' Storing the cursor point here keeps MouseCurrentPos in step with the
                        ' placement just made in formPos.
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle29_5.
    ''' </summary>
    Private Sub triangle29_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_5.MouseMoveEvent
        Me.triangle29_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle29_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step means a piece far above the panel, for example at Top
                    ' -100, needs 102 move events in this branch to reach Top 2.
                    formNewPos.Y = triangle29_5.Top + 1
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle29_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' No upper bound is checked on the nudged value, and X keeps growing by
                        ' one per event only while Left stays at 1 or less.
                        formNewPos.X = triangle29_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same drag rule to triangle29_6.
    ''' </summary>
    Private Sub triangle29_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_6.MouseMoveEvent
        Me.triangle29_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The test reads the piece's current Top, which the previous event set. So the
                ' outcome of one event decides which branch the next event takes.
                If triangle29_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_6.Top + 1
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle29_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle29_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle29_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Without this call, the free branch would repaint the same way the edge
                        ' branches do, through the Location change alone.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle30_1.
    ''' </summary>
    Private Sub triangle30_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_1.MouseMoveEvent
        Me.triangle30_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle30_1.Top <= 1 Then
                    ' Converting through Panel1 rather than through the form keeps the coordinates
                    ' relative to the panel's client area, whatever the panel's offset inside the
                    ' form.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_1.Top + 1
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle30_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' With Left 0 and the cursor at Panel1 (-20, 90), the piece goes to (1,
                        ' 90). The next event takes this branch again and moves it to X 2.
                        formNewPos.X = triangle30_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rule to triangle30_2.
    ''' </summary>
    Private Sub triangle30_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_2.MouseMoveEvent
        Me.triangle30_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece at Top 1 and Left 0 takes this branch: Y becomes 2 and X follows the
                ' cursor. The Left test is reached only on a later event.
                If triangle30_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' As in every handler, the nudge adds 1 to the piece's own Top.
                    formNewPos.Y = triangle30_2.Top + 1
                    triangle30_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle30_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left is raised by one from its own value, so the cursor's X is ignored
                        ' in this branch.
                        formNewPos.X = triangle30_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle30_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' This is the only repaint in the handler. It runs after the piece and the
                        ' shared fields hold their new values.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

#End Region

End Class
