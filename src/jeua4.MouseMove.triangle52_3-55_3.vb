' Moves picture controls with the pointer while the left button is held, with one MouseMove
' handler per control, all sharing the same body. Each handler raises its control above its
' siblings. When the event reports button 1 and the shared _mouseDown flag is set, it reads the
' screen pointer, converts it to Panel1 client coordinates and places the control's top-left
' corner there. A control whose Top or Left is at most 1 is instead pushed one pixel off that edge
' per event while the other axis follows the pointer. Every placement overwrites the shared fields
' formNewPos, formPos and MouseCurrentPos, so the control moved last sets their values.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised by the TransPicture control on every pointer move over triangle52_3, whether or not a
    ''' button is down; e.button carries the button state for that move.
    ''' </summary>
    Private Sub triangle52_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_3.MouseMoveEvent
        ' The control is raised before any button check, so simply passing the pointer over it
        ' puts it on top of any control it overlaps.
        triangle52_3.BringToFront()
        ' Only the exact value 1 passes, so a move that reports a combined value, such as a second
        ' button held as well, leaves the control where it is.
        If e.button = 1 Then
            ' _mouseDown is a class field shared by every control; these handlers only read it, so
            ' whatever sets and clears it decides when a drag is live.
            If _mouseDown Then
                ' The top edge is tested first. A piece touching both the top and the left edge
                ' takes only this branch, so Y is nudged while X keeps following the pointer. The
                ' +1 lets a piece within one pixel of the limit count as at the edge. A Top
                ' of 1 triggers the nudge and 2 does not.
                If triangle52_3.Top <= 1 Then
                    ' Control.MousePosition is in screen coordinates, and PointToClient turns it
                    ' into Panel1 client coordinates so it can be used directly as a Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Worked example: a Top of 0 gives Y 1 on this event, the next event sees Top
                    ' 1 and gives Y 2, and the one after sees Top 2 and takes the final branch. A
                    ' Top of -5 takes seven events to reach 2.
                    formNewPos.Y = triangle52_3.Top + 1
                    ' Both coordinates of formNewPos are rewritten just before this assignment, so
                    ' no value left over from an earlier move of another control reaches this
                    ' placement.
                    triangle52_3.Location = formNewPos
                    ' formPos and MouseCurrentPos record the placed location and the pointer for
                    ' use elsewhere in the class; these handlers only write them.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_3.Left <= 1 Then
                    ' This branch is reached only when Top is above 1, so a control in the corner
                    ' is freed from the top edge first and only then from the left.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' As with Y above, the step builds on this piece's own Left.
                    formNewPos.X = triangle52_3.Left + 1
                    ' With Left 0 and the pointer at client (-3, 80), the control goes to (1, 80):
                    ' Y follows the pointer while X climbs by one pixel.
                    formNewPos.Y = MouseNewPos.Y
                    ' Neither edge branch calls Me.Refresh, so the forced repaint happens only on
                    ' free drag steps.
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On a free drag the control's top-left corner snaps to the pointer, with no
                    ' offset for where on the control the button was pressed, so a control grabbed
                    ' near its middle jumps.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and all its children and repaints them at once,
                    ' instead of waiting for the message loop.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle52_3, applied to triangle52_4. A change to the edge logic has to
    ''' be repeated in every handler to keep the controls behaving alike.
    ''' </summary>
    Private Sub triangle52_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_4.MouseMoveEvent
        triangle52_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 still takes this branch, so from Top 1 this event sets Y to
                ' 2, and only the next event follows the pointer.
                If triangle52_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the pointer here, so while the control sits at the top edge the
                    ' user can move it sideways but not up or down.
                    formNewPos.Y = triangle52_4.Top + 1
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle52_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' With the pointer held still at client Y 0, Top 2 lands at Y 0 here. The next
                    ' event lifts it to 1, the one after to 2, and then it drops back to 0, so the
                    ' control cycles between the edge branch and this one.
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle52_5. It acts on the control named in its Handles clause and never uses
    ''' sender.
    ''' </summary>
    Private Sub triangle52_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_5.MouseMoveEvent
        triangle52_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Only the top and left edges are tested. A control dragged past the right or
                ' bottom of Panel1 takes the final branch and keeps following the pointer.
                If triangle52_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_5.Top + 1
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X comes from the control's current Left rather than the pointer, so a
                    ' control at Left -3 needs five events (to -2, -1, 0, 1, 2) before it follows
                    ' the pointer horizontally again.
                    formNewPos.X = triangle52_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle52_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_6.MouseMoveEvent
        ' The control is raised even when the move is not part of a drag, so sweeping the pointer
        ' across stacked controls changes their order.
        triangle52_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle52_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_6.Top + 1
                    triangle52_6.Location = formNewPos
                    ' formPos receives the same point as the control's Location, while
                    ' MouseCurrentPos keeps the raw pointer; in this edge branch the two differ in
                    ' Y.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle52_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is skipped in both edge branches, so the full synchronous repaint
                    ' runs only while the control follows the pointer freely.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle53_1. The checks run in the same order as for the other controls: raise,
    ''' button value, drag flag, then top edge, left edge and free drag.
    ''' </summary>
    Private Sub triangle53_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_1.MouseMoveEvent
        triangle53_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The nudge continues from the piece's own position.
                If triangle53_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_1.Top + 1
                    ' The control moves one pixel per event, so how fast it leaves the edge
                    ' depends on how many move events arrive, not on how far the pointer travels.
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Top 1 and Left 0, the top branch wins and moves Y to 2 with X taken
                    ' from the pointer. This line runs only on a later event that still finds Left
                    ' at most 1.
                    formNewPos.X = triangle53_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle53_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_2.MouseMoveEvent
        triangle53_2.BringToFront()
        ' The button value is tested before the shared flag, and both must hold: a left-button
        ' move while _mouseDown is False only raises the control.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle53_2.Top <= 1 Then
                    ' Each branch reads MousePosition on its own, so every move converts the
                    ' pointer once, just before it is used.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_2.Top + 1
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle53_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_3.MouseMoveEvent
        triangle53_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle53_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_3.Top + 1
                    ' Location is set from the whole point in one assignment rather than through
                    ' Top and Left separately, so the control moves in a single step.
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The point is in Panel1 client coordinates and is applied as is, so the
                    ' control lines up with the pointer only while its parent uses those same
                    ' coordinates.
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle53_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_4.MouseMoveEvent
        triangle53_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' With Top 1 and the pointer at client (40, 90), this branch sets Location to (40,
                ' 2): X follows the pointer and Y is pushed down by one.
                If triangle53_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_4.Top + 1
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Each free drag step costs a full synchronous repaint of the form and every
                    ' child control.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle53_5, wired through its Handles clause. Renaming the control means
    ''' updating that clause and every direct reference in the body.
    ''' </summary>
    Private Sub triangle53_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_5.MouseMoveEvent
        triangle53_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle53_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_5.Top + 1
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A Left of 1 gives X 2 here, so, as at the top edge, the next event leaves
                    ' this branch.
                    formNewPos.X = triangle53_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle53_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_6.MouseMoveEvent
        triangle53_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle53_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_6.Top + 1
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos takes the converted pointer in every branch, so after any
                    ' move it holds where the pointer was, even when the control was placed
                    ' elsewhere.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle54_1. Nothing in the body depends on the digits in the control's name;
    ''' every handler runs the same steps on its own control.
    ''' </summary>
    Private Sub triangle54_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_1.MouseMoveEvent
        triangle54_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle54_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 uses the Top read before this assignment, so each event moves the
                    ' control exactly one pixel no matter how far the pointer has moved.
                    formNewPos.Y = triangle54_1.Top + 1
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' After this assignment the control's corner sits exactly on the pointer, so
                    ' Top and Left here equal the pointer's client coordinates.
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle54_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_2.MouseMoveEvent
        triangle54_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The Top test uses the control's position from the previous event, not the new
                ' pointer, so the branch is chosen by where the control is rather than where the
                ' pointer is going.
                If triangle54_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_2.Top + 1
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    ' In this edge branch MouseCurrentPos still records the full pointer, even
                    ' though only its Y was used to place the control.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle54_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_3.MouseMoveEvent
        ' The control comes to the front on every move event, not just once when a drag starts.
        triangle54_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle54_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_3.Top + 1
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The left nudge works like the top one: the pointer's X is ignored until Left
                    ' has climbed to 2.
                    formNewPos.X = triangle54_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Because this repaint is synchronous, fast pointer movement triggers a full
                    ' redraw for each free drag step.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle54_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_4.MouseMoveEvent
        triangle54_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Even with Top at 0 and the pointer far below, this event only moves the control
                ' to Y 1; it catches up with the pointer once Top is above 1.
                If triangle54_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_4.Top + 1
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_4.Location = formNewPos
                    ' formPos gets the value just assigned to Location, so both hold the same
                    ' point after a free drag step.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle54_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_5.MouseMoveEvent
        triangle54_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The edge test sees Top 1 as touching, so the control ends the nudge at Top 2.
                If triangle54_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_5.Top + 1
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes straight from the pointer, so dragging above Panel1's top gives a
                    ' Top of 0 or below, and the next event takes the top-edge branch.
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle54_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_6.MouseMoveEvent
        triangle54_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A control dragged until Top and Left are both negative is pushed down first; its
                ' Left is nudged only once Top has passed 1.
                If triangle54_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_6.Top + 1
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch forces an immediate repaint after the move.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle55_1. The logic is the same as for every other control; only the control
    ''' it moves differs.
    ''' </summary>
    Private Sub triangle55_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_1.MouseMoveEvent
        triangle55_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle55_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_1.Top + 1
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Worked example: Left 1 with the pointer at client Y 60 places the control at
                    ' (2, 60), and the next event lets X follow the pointer.
                    formNewPos.X = triangle55_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle55_2. It does nothing beyond raising the control unless both the button
    ''' value and the shared drag flag allow it.
    ''' </summary>
    Private Sub triangle55_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_2.MouseMoveEvent
        triangle55_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle55_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A Top of -1 goes to 0 here, then to 1 and then to 2, so three events pass
                    ' before the pointer's Y takes over.
                    formNewPos.Y = triangle55_2.Top + 1
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle55_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_3.MouseMoveEvent
        ' Raised on every move over triangle55_3, so this control rises above its neighbours even
        ' when no drag is in progress.
        triangle55_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle55_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_3.Top + 1
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X is taken from the control's own Left, so the pointer's horizontal position
                    ' has no effect until Left reaches 2.
                    formNewPos.X = triangle55_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Invalidates and repaints the whole form and its children at once after each
                    ' free placement of this control.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
