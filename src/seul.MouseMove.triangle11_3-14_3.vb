' Drags the triangle piece controls around inside Panel1 with the mouse, one MouseMoveEvent
' handler per piece, each repeating the same three-way logic. Every move event first raises its
' piece above its siblings; then, only when the button argument is 1 and the form-level _mouseDown
' flag is set, the pointer's screen position is converted to Panel1 client coordinates and the
' piece's top-left corner is placed there. A piece whose Top is at most 1, or else whose Left is
' at most 1, is instead nudged one pixel inward on that axis per event. All handlers write the
' same shared fields formNewPos, formPos and MouseCurrentPos, and none of them changes _mouseDown,
' so other code has to set and clear it for a drag to start and stop.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

#Region "Declaring private variables"

#End Region

#Region "Events handlers"


#End Region

#Region "Méthodes des triangles divisibles par 3"


    ''' <summary>
    ''' Handles move events from the triangle11_3 ActiveX picture control; the event arrives whether
    ''' or not a button is held, so the raise below also runs on plain hover.
    ''' </summary>
    Private Sub triangle11_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_3.MouseMoveEvent
        ' BringToFront runs before any test, so hovering over a piece with no button down is
        ' enough to put it above the pieces it overlaps.
        triangle11_3.BringToFront()
        ' The event's button argument must equal 1, the left button under the VB6 mouse-button
        ' codes; with left and right held together the code is 3 and the piece does not move.
        If e.button = 1 Then
            ' _mouseDown is a form-level flag shared by every handler and never set here; while it
            ' is False, move events only raise the piece.
            If _mouseDown Then
                ' Calculate new position
                If triangle11_3.Top <= 1 Then
                    ' Top-edge case, reached when Top is at most 1. A Top of 1 is pushed but 2 is
                    ' not. It is tested before the left edge, so a piece in the corner is pushed
                    ' down first and moves right only on later events.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still follows the pointer in this case, even when the pointer is left of
                    ' the panel, because Left is not tested until a later event reaches the
                    ' ElseIf.
                    formNewPos.X = MouseNewPos.X
                    ' Y adds one pixel to the piece's own Top instead of reading the cursor. The
                    ' piece moves down exactly 1 per move event: Y 0 becomes 1, then 2, until
                    ' Top passes 1.
                    formNewPos.Y = triangle11_3.Top + 1
                    ' Location is relative to the piece's parent, so it lines up with the Panel1
                    ' pointer point only when that parent is Panel1.
                    triangle11_3.Location = formNewPos
                    ' Both shared fields now hold this piece's last position and pointer point; no
                    ' handler here reads them, and whichever piece moves next overwrites them.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_3.Left <= 1 Then
                    ' Left-edge case, reached only when the top test failed. The threshold rule is
                    ' the same, with Left at most 1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X adds one pixel to the piece's own Left: X 1 becomes 2 on this event, while
                    ' Y still tracks the cursor.
                    formNewPos.X = triangle11_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free-move case: the piece's top-left corner goes exactly to the pointer, so
                    ' the spot where the piece was grabbed is not kept and the piece jumps until
                    ' its corner sits under the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' There is no clamp here: dragging above or left of the panel makes Top or
                    ' Left negative, and the edge cases then walk the piece back one pixel per
                    ' event. With the pointer at panel Y -30, Top becomes -30, and 32 more events
                    ' are needed to reach Top 2.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its children synchronously, and only this
                    ' branch calls it; the edge branches move the piece without a forced repaint.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as the triangle11_3 handler, applied to triangle11_4; a change to one
    ''' piece's behaviour has to be repeated in every handler to keep the pieces alike.
    ''' </summary>
    Private Sub triangle11_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_4.MouseMoveEvent
        triangle11_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle11_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_4.Top + 1
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle11_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' If the pointer is still above or left of the panel once the nudging reaches
                    ' Top 2 or Left 2, this branch puts the piece straight back on the pointer,
                    ' and the nudging starts again on the next event.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle11_5, the same as the one for triangle11_3 apart from the control it
    ''' moves and raises.
    ''' </summary>
    Private Sub triangle11_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_5.MouseMoveEvent
        triangle11_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle11_5.Top <= 1 Then
                    ' MousePosition is the pointer's screen position when the handler runs;
                    ' PointToClient turns it into Panel1 client coordinates, so a pointer 10
                    ' pixels right of Panel1's client left edge gives X 10.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_5.Top + 1
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This case needs Top above 1 to be reached; for example Left 0 with Top 40
                    ' moves to Left 1 while Top jumps to the pointer's Y.
                    formNewPos.X = triangle11_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Both coordinates of the shared formNewPos are assigned in every branch
                    ' before use, so nothing from another piece's last drag carries into this one.
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle11_6, with the same branch order: top edge, then left edge, then
    ''' free move.
    ''' </summary>
    Private Sub triangle11_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_6.MouseMoveEvent
        triangle11_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle11_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The threshold is 1, not 0, so Top 1 still counts as the edge: with the
                    ' pointer held at panel Y 1, the piece alternates between Top 1 from the
                    ' free-move case and Top 2 from this case on successive events.
                    formNewPos.Y = triangle11_6.Top + 1
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle11_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Me.Refresh redraws the whole form, not just Panel1, so each free-move event
                    ' repaints every control on it.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle12_1, with the same three cases as the triangle11 handlers.
    ''' </summary>
    Private Sub triangle12_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_1.MouseMoveEvent
        triangle12_1.BringToFront()
        ' A move event with any other button code, or with none, leaves the piece where it is
        ' after raising it.
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle12_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_1.Top + 1
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left + 1 uses the piece's Left from before this event, so the nudge is
                    ' relative: Left -12 becomes -11 whatever the pointer's X.
                    formNewPos.X = triangle12_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With the pointer at Panel1 point (150, 80), Location becomes (150, 80),
                    ' which puts the piece's top-left corner under the pointer.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle12_2; like the others it tests only its own control's Top and Left, so
    ''' no piece's position depends on another's.
    ''' </summary>
    Private Sub triangle12_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_2.MouseMoveEvent
        triangle12_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle12_2.Top <= 1 Then
                    ' The pointer point is converted even in the edge cases, where only one of its
                    ' coordinates is placed, so MouseCurrentPos still receives the full pointer
                    ' point.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_2.Top + 1
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The new location is used as it stands, with no snapping or overlap test, so
                    ' the piece can be placed anywhere, including past the panel's right or bottom
                    ' edge.
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle12_3; like every handler here it names its control directly and
    ''' does not read sender.
    ''' </summary>
    Private Sub triangle12_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_3.MouseMoveEvent
        triangle12_3.BringToFront()
        If e.button = 1 Then
            ' The _mouseDown test is nested inside the button test, so both must pass; a left
            ' button held while _mouseDown is False moves nothing.
            If _mouseDown Then
                ' Calculate new position
                If triangle12_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_3.Top + 1
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The same formNewPos is shared by every piece; Windows Forms raises these
                    ' events one at a time on the UI thread, so one piece's values cannot mix with
                    ' another's mid-handler.
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle12_4, with the same three cases as the other pieces.
    ''' </summary>
    Private Sub triangle12_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_4.MouseMoveEvent
        triangle12_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle12_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This case does not read the pointer's Y at all, so it behaves the same
                    ' whether the pointer is 1 or 500 pixels above the panel.
                    formNewPos.Y = triangle12_4.Top + 1
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_4.Left + 1
                    ' Y follows the pointer unchecked here, so it can take the piece above the
                    ' panel again; the top-edge case then applies on the next event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle12_5, identical in every branch to the one for triangle12_4.
    ''' </summary>
    Private Sub triangle12_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_5.MouseMoveEvent
        ' Since every move event raises its piece, whichever piece last received a move event is
        ' drawn above the others, even without a drag.
        triangle12_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle12_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_5.Top + 1
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' X and Y are copied one at a time from MouseNewPos, so formNewPos ends as the
                    ' same point; the edge cases use the same field-by-field form to replace one
                    ' axis.
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle12_6, with the same logic as the pieces before it.
    ''' </summary>
    Private Sub triangle12_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_6.MouseMoveEvent
        triangle12_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle12_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Trace for a piece dragged to panel Y -8: this case raises Top to -7, -6 and
                    ' so on, reaching 2 on the tenth event, after which a pointer still above the
                    ' panel pulls it back up.
                    formNewPos.Y = triangle12_6.Top + 1
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Because this repaint is synchronous, a fast drag repaints on every move
                    ' event; the edge cases skip it and leave repainting to the normal Windows
                    ' Forms painting.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle13_1, with the same top, left and free-move cases as the triangle11
    ''' and triangle12 pieces.
    ''' </summary>
    Private Sub triangle13_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_1.MouseMoveEvent
        triangle13_1.BringToFront()
        ' Both conditions are nested Ifs, so their order does not change which events move the
        ' piece.
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle13_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_1.Top + 1
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The left case needs Top above 1; for example Top 50 and Left -4 gives Left
                    ' -3, with Top set to the pointer's Y on this event.
                    formNewPos.X = triangle13_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Handler for triangle13_2; changing the edge threshold of 1 means editing both the If and
    ''' ElseIf tests here and in every other handler.
    ''' </summary>
    Private Sub triangle13_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_2.MouseMoveEvent
        triangle13_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle13_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This only runs while Top is at most 1, so the new Y is at most 2.
                    formNewPos.Y = triangle13_2.Top + 1
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' When the piece is well inside, for example Top 20 and Left 30, both edge
                    ' tests fail and this case runs.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle13_3, identical to the others apart from the control.
    ''' </summary>
    Private Sub triangle13_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_3.MouseMoveEvent
        triangle13_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle13_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Because X is taken from the pointer here, a sideways drag along the top edge
                    ' still moves the piece sideways while it is nudged down.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_3.Top + 1
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The corner sits under the pointer, so the piece's width and height play no
                    ' part in its position; a large piece dragged near the right edge extends past
                    ' it.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Handler for triangle13_4, with the same three cases.
    ''' </summary>
    Private Sub triangle13_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_4.MouseMoveEvent
        ' BringToFront is also called in the middle of a drag, so the dragged piece stays above
        ' any piece it crosses.
        triangle13_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle13_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_4.Top + 1
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left 1 here gives X 2; on the next event the free-move case applies and the
                    ' piece jumps to the pointer's X, which may be below 2 again.
                    formNewPos.X = triangle13_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle13_5, with the same three cases.
    ''' </summary>
    Private Sub triangle13_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_5.MouseMoveEvent
        triangle13_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle13_5.Top <= 1 Then
                    ' The pointer point is converted once per event and reused for both formNewPos
                    ' and MouseCurrentPos, so the two agree within the event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_5.Top + 1
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle13_6, with the same three cases.
    ''' </summary>
    Private Sub triangle13_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_6.MouseMoveEvent
        triangle13_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle13_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_6.Top + 1
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos gets the real pointer point even though Y was nudged, so it
                    ' can differ from formPos: with the pointer at (40, -10) and Top 0, formPos is
                    ' (40, 1) and MouseCurrentPos is (40, -10).
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle14_1, with the same cases as the earlier pieces.
    ''' </summary>
    Private Sub triangle14_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_1.MouseMoveEvent
        triangle14_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle14_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_1.Top + 1
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    ' After a left nudge from Left 1 with the pointer at (-5, 60), formPos holds
                    ' (2, 60) while MouseCurrentPos holds (-5, 60).
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Handler for triangle14_2, with the same three cases.
    ''' </summary>
    Private Sub triangle14_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_2.MouseMoveEvent
        triangle14_2.BringToFront()
        ' With no button pressed the handler ends here after the raise, which is the hover case.
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle14_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_2.Top + 1
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Reached only once Top and Left are both above 1, so the pointer sets both
                    ' coordinates.
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle14_3, the last piece handled here, with the same three cases.
    ''' </summary>
    Private Sub triangle14_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_3.MouseMoveEvent
        triangle14_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Calculate new position
                If triangle14_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The nudge is one pixel per event whatever the pointer speed, so a piece at
                    ' Top -100 needs 102 events to reach Top 2.
                    formNewPos.Y = triangle14_3.Top + 1
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh ends the free-move case; the handler then returns, leaving the
                    ' shared fields set until the next move event of any piece.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub


#End Region

End Class
