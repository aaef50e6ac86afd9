' Lets the user drag triangle pieces around Panel1 with the mouse, one handler per piece, each
' repeating the same steps for its own control. On every mouse move the piece is raised above its
' siblings. When the event's button value is 1 and the form-level _mouseDown flag is True, the
' cursor's screen position is converted to Panel1 client coordinates and becomes the piece's new
' top-left corner. A piece whose Top or Left is already 1 or less is instead pushed one pixel
' inward on that axis per event, while its other axis still follows the pointer. All nineteen
' handlers work through the same form fields (MouseNewPos, formNewPos, formPos, MouseCurrentPos)
' and none of them assigns _mouseDown, so a drag starts and stops only where that flag is set and
' cleared.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse move over triangle46_1, whether or not a button is held. The event's own
    ''' coordinates are never read; the new position comes from Cursor.Position at the moment the
    ''' handler runs, so a late event still places the piece where the pointer is now.
    ''' </summary>
    Private Sub triangle46_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_1.MouseMoveEvent
        ' Raising the piece comes before any button test, so merely passing the pointer over a
        ' piece puts it on top of the controls that share its parent, and the piece being dragged
        ' stays above the ones it crosses.
        triangle46_1.BringToFront()
        ' Only a button value of exactly 1 drags; any other value, including 0 when no button is
        ' held, skips the whole move.
        If e.button = 1 Then
            ' These handlers read _mouseDown but never assign it, so both conditions must hold on
            ' the same event; with the button value at 1 but the flag False, the piece stays where
            ' it is.
            If _mouseDown = True Then
                ' Compares the piece's Top with Panel1's top edge plus one:
                ' a piece Top of 1 or less takes this branch.
                If triangle46_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' X still follows the pointer on this branch, so a piece caught at the top
                    ' edge can slide sideways while it is nudged down.
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the pointer here. It steps one pixel down from the piece's
                    ' own Top on each event (0 becomes 1), so each further move nudges
                    ' the piece off the top edge.
                    formNewPos.Y = triangle46_1.Top + 1
                    ' Cursor.Position is in screen coordinates and is converted to Panel1's, so the
                    ' piece's top-left corner takes these values.
                    triangle46_1.Location = formNewPos
                    ' formPos and MouseCurrentPos are written by every branch of every handler
                    ' here but read by none of them; they keep the last placed corner and pointer
                    ' position for the rest of the form.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_1.Left <= 1 Then
                    ' Left is tested only when Top is above 1, so a piece in the corner goes to
                    ' the top branch first. Trace from Location (0,0) with the pointer held at
                    ' (-5,-3): the events give (-5,1), then (-5,2), then this branch gives
                    ' (-4,-3), and Top -3 sends the next event back to the top branch.
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' X steps one pixel right from the piece's own Left on each event (0 becomes
                    ' 1), while Y follows the pointer.
                    formNewPos.X = triangle46_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The usual case, where the corner goes straight to the pointer. Example:
                    ' Panel1's client origin at screen (100,50) and the cursor at screen (400,300)
                    ' give MouseNewPos (300,250), so the piece lands with Left 300 and Top 250.
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' No grab offset is kept, so at the start of a drag the piece jumps until its
                    ' corner sits under the pointer. Location is measured in the parent's client
                    ' area, so the corner lines up with the pointer only while the piece sits
                    ' directly in Panel1.
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the form at once; the two edge branches leave
                    ' painting to the usual paint cycle after the Location change.
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag steps as the triangle46_1 handler, tied to triangle46_2 by the Handles clause.
    ''' Every statement inside names that control, so a copy made for a new piece has to rename each
    ''' reference or it will move the wrong piece.
    ''' </summary>
    Private Sub triangle46_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_2.MouseMoveEvent
        triangle46_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The three branches are exclusive and tried in the order top, left, free. Only
                ' Top and Left are ever compared, so a piece follows the pointer past Panel1's
                ' right and bottom sides without any check.
                If triangle46_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    ' The nudge takes one event per pixel: from Top -10 it needs twelve events
                    ' (-9, -8 and so on up to 2) before Top exceeds 1 and, with Left above 1, the
                    ' piece follows the pointer freely again.
                    formNewPos.Y = triangle46_2.Top + 1
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' The same one-pixel step on the X axis: Left -3 becomes -2, and the piece
                    ' keeps taking this branch, Top permitting, until Left reaches 2.
                    formNewPos.X = triangle46_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' All handlers share MouseNewPos, formNewPos, formPos and MouseCurrentPos; Windows Forms
    ''' raises these events one at a time on the UI thread, so each handler finishes with the fields
    ''' before the next begins.
    ''' </summary>
    Private Sub triangle46_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_3.MouseMoveEvent
        triangle46_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece whose Top is 2 or more never enters this branch, even with the pointer
                ' above the panel. The free branch then copies the pointer's negative Y into Top:
                ' Top 40 with the pointer at Y -15 becomes Top -15, and the next event starts the
                ' nudge at -14.
                If triangle46_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_3.Top + 1
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle46_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' Every branch sets both X and Y of the shared formNewPos before it is used,
                    ' so no value from an earlier drag of another piece carries over.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle46_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_4.MouseMoveEvent
        triangle46_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle46_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_4.Top + 1
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos gets the whole pointer position even here, where the piece's
                    ' Y came from its own Top, so the two can differ by however far the pointer
                    ' has left the panel.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' A piece at Left 1 moves to Left 2 here, and from the next event on this
                    ' branch no longer applies to it.
                    formNewPos.X = triangle46_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh here is the form's, so every control on the form repaints on each
                    ' free-drag move, not only Panel1 and this piece.
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle46_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_5.MouseMoveEvent
        triangle46_5.BringToFront()
        ' Nested Ifs rather than AndAlso, but the effect is the same: _mouseDown is only looked at
        ' when the button value is 1.
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle46_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    ' Each step needs another move event, so a piece at the edge creeps inward
                    ' only as fast as move events arrive; one event from Top 0 leaves it at Top 1.
                    formNewPos.Y = triangle46_5.Top + 1
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle46_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle46_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_6.MouseMoveEvent
        triangle46_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Boundary values: Top 1 still counts as the edge and becomes 2; Top 2 goes on to
                ' the Left test. Left behaves the same way on the next branch.
                If triangle46_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_6.Top + 1
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle46_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle47_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_1.MouseMoveEvent
        triangle47_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example for this piece at Location (1,30) with the pointer at (80,60): Top 1
                ' sends it here, giving (80,2); the next event, pointer unchanged, finds Top 2 and
                ' Left 80 and places it at (80,60).
                If triangle47_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_1.Top + 1
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle47_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle47_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_2.MouseMoveEvent
        triangle47_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle47_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_2.Top + 1
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' Example at Location (0,50) with the pointer at (30,70): Top 50 is above 1
                    ' but Left 0 is not, so the piece goes to (1,70); the next event, with Left 1,
                    ' gives (2,70); the third places it at (30,70).
                    formNewPos.X = triangle47_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle47_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_3.MouseMoveEvent
        triangle47_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle47_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' All values are whole pixels in Panel1's client area, and the edge steps add
                    ' exactly one to the current Top or Left.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_3.Top + 1
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle47_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh paints synchronously, so each free-drag move waits for the whole
                    ' form to repaint before the handler returns.
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle47_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_4.MouseMoveEvent
        triangle47_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle47_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_4.Top + 1
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' With Top 120 and Left -1, this branch yields Left 0 and Top equal to the
                    ' pointer's Y; two more events bring Left to 1 and then 2, and only the event
                    ' after that lets X follow the pointer.
                    formNewPos.X = triangle47_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' triangle47_5 shares the drag fields with every other piece, so whichever piece's handler ran
    ''' last decides what formPos and MouseCurrentPos hold.
    ''' </summary>
    Private Sub triangle47_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_5.MouseMoveEvent
        triangle47_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle47_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_5.Top + 1
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle47_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle47_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle47_6.MouseMoveEvent
        triangle47_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle47_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_6.Top + 1
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle47_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Setting Location moves the control in one step, changing Left and Top
                    ' together rather than through an intermediate position.
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle48_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_1.MouseMoveEvent
        triangle48_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle48_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -1 with the pointer at (200,-40) in Panel1 gives Location
                    ' (200,0); the piece is still at the edge, so the next event gives the
                    ' pointer's X and Top 1.
                    formNewPos.Y = triangle48_1.Top + 1
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle48_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle48_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_2.MouseMoveEvent
        triangle48_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle48_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_2.Top + 1
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle48_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' The free branch copies the pointer as it is, so a pointer at (12,1) lands
                    ' the piece at Top 1, and its next move then goes through the top-edge branch
                    ' even though it was placed there by a normal drag.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle48_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_3.MouseMoveEvent
        triangle48_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle48_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_3.Top + 1
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    ' Left + 1 ignores the pointer's X entirely: with Top above 1, Left 1 and the
                    ' pointer at X 500, this event moves the piece only to Left 2, and the jump to
                    ' 500 comes on the next event.
                    formNewPos.X = triangle48_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle48_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_4.MouseMoveEvent
        triangle48_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle48_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_4.Top + 1
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle48_4.Left + 1
                    ' Y comes straight from the pointer here, so the piece can slide along the
                    ' left edge vertically at full pointer speed while creeping one pixel right
                    ' per event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle48_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_5.MouseMoveEvent
        triangle48_5.BringToFront()
        ' The button value is compared as a plain number, the same value in every handler here, so
        ' changing which button drags means editing each handler.
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle48_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_5.Top + 1
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle48_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle48_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle48_6.MouseMoveEvent
        triangle48_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle48_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_6.Top + 1
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle48_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reading Cursor.Position and converting it through Panel1 puts every piece in
                    ' one coordinate space, Panel1's client area, whichever control raised the
                    ' event.
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle49_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_1.MouseMoveEvent
        triangle49_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle49_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    ' For this piece too, each one-pixel step away from the top edge needs a
                    ' further move event, so the piece creeps inward only while the pointer keeps
                    ' moving.
                    formNewPos.Y = triangle49_1.Top + 1
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = triangle49_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Cursor.Position) 'the mouse's position in Panel1
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
End Class
