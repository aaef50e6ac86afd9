' Drags picture pieces around Panel1 with the pointer while a drag is active and the reported
' button is 1; on each move event the piece is raised and its top-left corner is placed at the
' pointer, converted from screen to Panel1 client coordinates. Each of the nineteen handlers
' repeats the same three-way rule: a piece at Top 1 or less is stepped down one pixel, otherwise a
' piece at Left 1 or less is stepped right one pixel, otherwise it follows the pointer on both
' axes and the form is repainted. All handlers read the shared _mouseDown flag and write the same
' form-level fields (MouseNewPos, formNewPos, formPos, MouseCurrentPos), so those fields always
' describe whichever piece moved last. No handler uses sender or the event's own coordinates; the
' pointer is always read from Control.MousePosition instead.
Option Explicit On
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each event reaches a placement only after both the button test and the shared _mouseDown
    ''' test pass. Then exactly one of the three branches runs, so per event a piece is either
    ''' nudged on one axis or moved on both.
    ''' </summary>
    Private Sub triangle17_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_5.MouseMoveEvent
        ' This runs before any test, so a move event with no drag under way still raises this
        ' piece above its siblings; hovering alone changes the stacking order.
        triangle17_5.BringToFront()
        ' Only a button value of exactly 1 leads to placement; any other value, whether another
        ' button or a combination, falls through and the piece stays where it is.
        If e.button = 1 Then
            ' _mouseDown is one form-level flag read by every piece's handler, so the button value
            ' alone is not enough; while the flag is False, move events only raise the piece.
            If _mouseDown = True Then
                ' Top is tested before left, so at the corner only the top nudge runs and X keeps
                ' following the pointer. The margin is 1 pixel: a Top of 1
                ' nudges and a Top of 2 moves freely.
                If (triangle17_5.Top <= 1) Then 'haut
                    ' Control.MousePosition gives the pointer in screen pixels; it is read again
                    ' on each event and converted to Panel1's.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The pointer's X becomes the piece's Left unchanged, so the piece's left
                    ' edge, not the spot where it was grabbed, lines up with the pointer.
                    formNewPos.X = MouseNewPos.X
                    ' The step starts from this piece's own Top. Example: a Top
                    ' of 0 gives 1, and each further move event at the edge adds 1 more.
                    formNewPos.Y = (triangle17_5.Top + 1)
                    ' Location is interpreted in the parent's coordinates, so placing Panel1
                    ' client coordinates here matches the pointer only while Panel1 is this
                    ' piece's parent.
                    triangle17_5.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by all handlers; from here on they
                    ' describe this piece and the pointer, replacing whatever the last moved piece
                    ' left there.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle17_5.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top case. X steps right by 1 from the piece's own Left while Y
                    ' follows the pointer. Example: a Left of 0 gives 1.
                    formNewPos.X = (triangle17_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free move example: with Panel1's client origin at screen (100, 50) and the
                    ' pointer at screen (340, 210), MouseNewPos is (240, 160), so the piece gets
                    ' Left 240 and Top 160.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free branch repaints; the two edge branches change Location without
                    ' calling Refresh().
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle17_5.
    ''' </summary>
    Private Sub triangle17_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_6.MouseMoveEvent
        triangle17_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top at or below 1 includes negative values. Example: a piece left at Top -5 by a
                ' free move above Panel1 is stepped to -4, -3, -2, -1, 0, 1 and 2 over seven
                ' events, and only the eighth event moves it freely again.
                If (triangle17_6.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle17_6.Top + 1)
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle17_6.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The left step ignores the pointer's X entirely, so while Left is 1 or less,
                    ' horizontal dragging has no effect beyond the one-pixel step per event.
                    formNewPos.X = (triangle17_6.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh() is called on the form, so the whole form and its child controls
                    ' are redrawn, not only this piece.
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle17_5.
    ''' </summary>
    Private Sub triangle18_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_1.MouseMoveEvent
        triangle18_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The edges are handled in turns. Example: Top 1, Left 0 and the pointer at Panel1
                ' (0, 40) give Location (0, 2); on the next event Top 2 fails the top test, the
                ' left test catches Left 0 and yields Left 1, with Top taken from the pointer's Y.
                If (triangle18_1.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle18_1.Top + 1)
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos stores the pointer even though the piece did not follow it
                    ' on Y, so here it can differ from the piece's Location by the gap between the
                    ' pointer and Top.
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle18_1.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle18_1.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle17_5. The edge nudges step from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle18_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_2.MouseMoveEvent
        triangle18_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The edge tests look only at Top and Left; nothing here limits Right or Bottom,
                ' so a pointer beyond Panel1's right or lower side carries the piece past it.
                If (triangle18_2.Top <= 1) Then 'haut
                    ' MousePosition is the cursor position when this line runs, not where it was
                    ' when the event was raised, so a fast pointer may already have moved on.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle18_2.Top + 1)
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle18_2.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle18_2.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle17_5. The edge nudges step from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle18_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_3.MouseMoveEvent
        ' Each handler names its own control throughout, so a handler made for another piece must
        ' change every reference, this one included, or it will raise and move a different piece.
        triangle18_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle18_3.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle18_3.Top + 1)
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle18_3.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle18_3.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' formNewPos is one shared field; each branch assigns both X and Y before
                    ' Location is set, so no coordinate left by an earlier piece carries over.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle18_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_4.MouseMoveEvent
        triangle18_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle18_4.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 never reads the pointer, so dragging up or down while at the top
                    ' edge moves the piece down one pixel per event in both cases.
                    formNewPos.Y = (triangle18_4.Top + 1)
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle18_4.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Top 50, Left -3 and the pointer at Panel1 (20, 80) give Location
                    ' (-2, 80); the pointer's Y applies at once while X creeps right.
                    formNewPos.X = (triangle18_4.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle18_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_5.MouseMoveEvent
        triangle18_5.BringToFront()
        ' Both this test and the flag test must hold; if either fails, nothing after the
        ' BringToFront call has any effect.
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle18_5.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle18_5.Top + 1)
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle18_5.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle18_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With the pointer to the left of or above Panel1, PointToClient returns
                    ' negative coordinates and this branch places the piece there; the edge
                    ' branches then pull it back one pixel per event on later moves.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle18_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_6.MouseMoveEvent
        triangle18_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle18_6.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because X tracks the pointer in this branch, a piece held at the top edge
                    ' still slides sideways freely, even to a negative Left, since the left test
                    ' is not reached while Top is 1 or less.
                    formNewPos.Y = (triangle18_6.Top + 1)
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle18_6.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle18_6.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle19_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_1.MouseMoveEvent
        triangle19_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The edge tests ignore the piece's size; only its Top and Left coordinates are
                ' compared with 1.
                If (triangle19_1.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle19_1.Top + 1)
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle19_1.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle19_1.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle19_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_2.MouseMoveEvent
        triangle19_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle19_2.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A stationary pointer still moves the piece here: each move event at the edge
                    ' adds 1 even when MouseNewPos is unchanged, whereas the free branch would put
                    ' the piece back at the same point.
                    formNewPos.Y = (triangle19_2.Top + 1)
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle19_2.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle19_2.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle19_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_3.MouseMoveEvent
        triangle19_3.BringToFront()
        If e.button = 1 Then
            ' If _mouseDown stays True after the button is released, the button test above still
            ' stops movement, because both checks must pass.
            If _mouseDown = True Then
                If (triangle19_3.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle19_3.Top + 1)
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle19_3.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle19_3.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle19_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_4.MouseMoveEvent
        triangle19_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle19_4.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle19_4.Top + 1)
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle19_4.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle19_4.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Both coordinates come from one MousePosition read, so X and Y describe the
                    ' same pointer instant.
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle19_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_5.MouseMoveEvent
        triangle19_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle19_5.Top <= 1) Then 'haut
                    ' PointToClient depends on Panel1's current screen position, so moving the
                    ' form between events changes the result for the same screen point.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle19_5.Top + 1)
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle19_5.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle19_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle19_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_6.MouseMoveEvent
        triangle19_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle19_6.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle19_6.Top + 1)
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle19_6.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle19_6.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh() paints before the handler returns, so its cost is paid on every
                    ' free-move event.
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle20_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_1.MouseMoveEvent
        triangle20_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top and Left are read from the control itself, not from formPos, so the edge
                ' test uses this piece's real position even when formPos last held another piece's
                ' location.
                If (triangle20_1.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle20_1.Top + 1)
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle20_1.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle20_1.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle20_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_2.MouseMoveEvent
        triangle20_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle20_2.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle20_2.Top + 1)
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle20_2.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example with a large Y: Left 1, Top 300 and the pointer at Panel1 (5, 900)
                    ' give Location (2, 900), since Y has no upper bound.
                    formNewPos.X = (triangle20_2.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle20_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_3.MouseMoveEvent
        ' BringToFront reorders the piece only among its siblings in the same parent control.
        triangle20_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle20_3.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle20_3.Top + 1)
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle20_3.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle20_3.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle17_5.
    ''' </summary>
    Private Sub triangle20_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_4.MouseMoveEvent
        triangle20_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If (triangle20_4.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle20_4.Top + 1)
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle20_4.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle20_4.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle20_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_5.MouseMoveEvent
        triangle20_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The first matching branch wins, so the order of these tests decides which edge
                ' has priority; with the left test first, a piece at both edges would creep right
                ' while its Y followed the pointer.
                If (triangle20_5.Top <= 1) Then 'haut
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle20_5.Top + 1)
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle20_5.Left <= 1) Then 'gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle20_5.Left + 1)
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Nothing here resets _mouseDown or the shared fields, so they keep this
                    ' event's values until the next handler writes them.
                    Refresh()
                End If
            End If
        End If
    End Sub
End Class
