' Drags AxTransPicture pieces around Panel1 with the mouse, using one MouseMoveEvent handler per
' piece, and every handler follows the same steps. Each handler raises its piece to the front.
' Then, only while the button value is 1 and the shared _mouseDown flag is True, it puts the
' piece's top-left corner at the pointer, converted from screen to Panel1 coordinates. A piece
' whose Top or Left is 1 or less is instead nudged inward by one pixel per event on that axis,
' while the other axis keeps following the pointer. All handlers write the shared fields
' formNewPos, formPos and MouseCurrentPos, so these hold whichever piece moved last, and only the
' free-movement path forces a form refresh.
Option Strict Off
Option Explicit On
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form


    'variables for referencing mouse-coordinates

    'these variables keep track of the Form's-location.

    Private Sub triangle55_4_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_4.MouseMoveEvent
        ' This runs on every move event over the piece, before any button test, so passing the
        ' pointer over a piece raises it above its siblings even when nothing is being dragged.
        triangle55_4.BringToFront()
        ' Only a button value of exactly 1 goes on to move the piece. Any other value leaves it in
        ' place, although it has already been brought to the front.
        If eventArgs.button = 1 Then
            ' None of these handlers changes _mouseDown, so it must already be True when the move
            ' events arrive, or no piece moves at all.
            If _mouseDown Then
                ' The top test comes first, so at the top-left corner only the vertical nudge
                ' applies. The limit is Panel1's top edge:
                ' this branch runs while the piece's Top is 1 or less.
                If triangle55_4.Top <= 1 Then
                    ' Control.MousePosition is read again in every branch and converted from
                    ' screen to Panel1 coordinates.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The pointer becomes the piece's left edge, so the grab offset is not kept.
                    ' With the pointer at X 140, Left becomes 140 even if the piece was grabbed
                    ' near its middle.
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the pointer here. It grows by one pixel per move event
                    ' from the piece's own Top, for example 0, then 1, then 2. The piece
                    ' creeps downward while X still tracks the pointer.
                    formNewPos.Y = triangle55_4.Top + 1
                    ' Location is set from Panel1 client coordinates, so the piece lands under the
                    ' pointer only while its parent shares Panel1's coordinate space.
                    triangle55_4.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by every handler, and each move
                    ' overwrites them, so afterward they describe only the piece that moved last.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_4.Left <= 1 Then
                    ' This branch is reached only when Top is above 1. A piece stuck at both edges
                    ' therefore climbs off the top edge first, and only after that is its Left
                    ' nudged.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For example, a Left of 0 becomes 1, then 2 on the next event, for as
                    ' long as the piece stays at the left edge.
                    formNewPos.X = triangle55_4.Left + 1
                    ' X creeps inward from the piece's Left, while Y still follows the pointer.
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In free movement both axes follow the pointer. For example, a pointer at
                    ' screen point (500, 300) with Panel1's client origin at screen (200, 150)
                    ' converts to (300, 150), and that becomes the piece's Location.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch forces an immediate redraw of the form and its child
                    ' controls. The two edge branches move the piece without it.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This runs the same steps as the triangle55_4 handler on triangle55_5, and its Handles clause
    ''' ties it to that control's MouseMoveEvent alone.
    ''' </summary>
    Private Sub triangle55_5_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_5.MouseMoveEvent
        triangle55_5.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' A negative Top also lands here, for instance after the pointer dragged the piece
                ' above Panel1. A Top of -20 becomes -19, then -18, and so on, one pixel per
                ' event, until it passes 1.
                If triangle55_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This adds 1 to the piece's own Top.
                    formNewPos.Y = triangle55_5.Top + 1
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The Left test only runs when Top is above 1, so each event nudges at most
                    ' one axis.
                    formNewPos.X = triangle55_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The event arguments' own coordinates are not used. Control.MousePosition
                    ' gives the pointer's current screen position no matter which piece raised the
                    ' event.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This redraw happens only on the free-movement path, so edge nudges on
                    ' triangle55_5 are not forced to repaint at once.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle55_6_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_6.MouseMoveEvent
        ' Raising the piece first means that when two pieces overlap, the one under the pointer is
        ' drawn on top before it is moved.
        triangle55_6.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' Top is read from the Location written by the previous event. A piece at Top 1
                ' moves to 2 here, and on the next event it leaves this branch and follows the
                ' pointer freely.
                If triangle55_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step starts from this piece's own Top.
                    formNewPos.Y = triangle55_6.Top + 1
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Each event adds exactly one pixel, so a piece whose Left is -15 needs 17
                    ' events to reach 2 and return to free movement.
                    formNewPos.X = triangle55_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' formNewPos is shared, but every branch sets both X and Y before using it, so
                    ' no coordinate from another piece's earlier move carries over.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_1_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_1.MouseMoveEvent
        ' A button value other than 1 skips the whole move, even if _mouseDown is True.
        triangle56_1.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' At the top-left corner, with Top 0 and Left 0, this branch wins. Left is then
                ' set from the pointer's X, not nudged.
                If triangle56_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_1.Top + 1
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' MouseNewPos is still stored below even though its X is not used for the
                    ' piece's position in this branch.
                    formNewPos.X = triangle56_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This call redraws the whole form, not just triangle56_1, on every
                    ' free-movement event.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_2_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_2.MouseMoveEvent
        ' Without this call, a dragged piece could pass beneath sibling pieces added later.
        triangle56_2.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' The test is inclusive, so a Top of exactly 1 still takes the one-pixel step down
                ' to 2.
                If triangle56_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_2.Top + 1
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle56_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer's Panel1 position, which may be negative or beyond Panel1's
                    ' size, is applied unchanged, so a piece can be dragged past Panel1's edges.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_3_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_3.MouseMoveEvent
        ' The piece is raised even when the button test below fails, so its stacking order changes
        ' on plain hover.
        triangle56_3.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' Here Y steps down from the piece's own Top, while X keeps following the pointer.
                If triangle56_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_3.Top + 1
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X steps by one per event from the piece's own Left, while Y follows the pointer.
                    formNewPos.X = triangle56_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' A pointer left of Panel1 gives a negative X here. Once applied, that
                    ' negative Left sends the next event into the left-edge branch.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_4_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_4.MouseMoveEvent
        ' The move handler for triangle56_4 runs the same sequence: raise, check the button value
        ' and _mouseDown, then place the piece.
        triangle56_4.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' With Top at 1 or less, Y ignores the pointer entirely, so dragging straight down
                ' from the top edge moves the piece one pixel per event instead of following.
                If triangle56_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_4.Top + 1
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_4.Left <= 1 Then
                    ' The pointer is read again even though only its Y sets the position here.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle56_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The edge branches above skip this forced redraw.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_5_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_5.MouseMoveEvent
        ' This runs even while the pointer only passes over triangle56_5 without a drag.
        triangle56_5.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                If triangle56_5.Top <= 1 Then
                    ' The pointer is converted to Panel1 coordinates before use, because
                    ' Control.MousePosition is in screen coordinates.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_5.Top + 1
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For example, a Left of 1 becomes 2, and the next event leaves this branch if
                    ' Top is still above 1.
                    formNewPos.X = triangle56_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached when Top and Left are both above 1, for example Top 2 and
                    ' Left 2, and then both axes follow the pointer.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_6_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_6.MouseMoveEvent
        ' The move handler for triangle56_6 raises its piece before testing anything.
        triangle56_6.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' The limit is Panel1's top edge plus 1, where the piece's Top is 0.
                If triangle56_6.Top <= 1 Then
                    ' The Y stored in MouseNewPos is recorded in MouseCurrentPos below but does
                    ' not move the piece in this branch.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_6.Top + 1
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X creeps inward one pixel from the piece's own Left, while Y takes the
                    ' pointer's Y in Panel1 coordinates.
                    formNewPos.X = triangle56_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' A forced redraw follows each free-movement step of triangle56_6.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_1_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_1.MouseMoveEvent
        ' The move handler for triangle57_1 follows the same raise, test and place sequence as the
        ' other pieces.
        triangle57_1.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' Top is checked before Left, so a piece that is low on both axes always resolves
                ' the top edge first.
                If triangle57_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This adds 1 to the piece's own Top.
                    formNewPos.Y = triangle57_1.Top + 1
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A Left of -3 becomes -2 here. The piece needs several more events before it
                    ' reaches 2 and follows the pointer again.
                    formNewPos.X = triangle57_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Here the pointer's Panel1 point becomes the piece's top-left corner as is.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_2_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_2.MouseMoveEvent
        ' Raising happens on every event, including those with no button held.
        triangle57_2.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' Only one of the three branches runs per event, chosen by Top first and Left
                ' second.
                If triangle57_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_2.Top + 1
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' In this branch X depends only on the piece's current Left, never on the
                    ' pointer.
                    formNewPos.X = triangle57_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this path forces the form and its child controls to redraw.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_3_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_3.MouseMoveEvent
        ' The move handler for triangle57_3 runs the same steps as its neighbors.
        triangle57_3.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' A piece dropped with Top at 1 or less starts its next drag in this branch, not
                ' in free movement.
                If triangle57_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_3.Top + 1
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For example, a Left of 0 becomes 1 on this event.
                    formNewPos.X = triangle57_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both axes follow the pointer once Top and Left are each above 1.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_4_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_4.MouseMoveEvent
        ' triangle57_4 is raised above its siblings before the drag checks run.
        triangle57_4.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' Repeated events while at the top edge step Y from 0 to 1 to 2, and after that
                ' the pointer controls Y again.
                If triangle57_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_4.Top + 1
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Y still follows the pointer here, so vertical dragging along the left edge
                    ' works normally.
                    formNewPos.X = triangle57_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This redraw runs only when neither edge branch applied.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_5_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_5.MouseMoveEvent
        ' The move handler for triangle57_5 starts by raising the piece.
        triangle57_5.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' Because Top is read from the control itself, the nudge builds on wherever the
                ' previous event left the piece.
                If triangle57_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_5.Top + 1
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A Left of 0 becomes 1 here.
                    formNewPos.X = triangle57_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The piece's corner jumps to the pointer, so its first free move after a
                    ' nudge can be a large jump if the pointer has moved away.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_6_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_6.MouseMoveEvent
        ' The move handler for triangle57_6 raises its piece first, then checks the button value
        ' and the drag flag.
        triangle57_6.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' With Top at -5, the next events give -4, -3, and so on, each adding one pixel.
                If triangle57_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_6.Top + 1
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle57_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In free movement the new position comes from Panel1's client coordinates,
                    ' not from the event arguments.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The redraw covers the whole form on each free step of triangle57_6.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle58_1_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_1.MouseMoveEvent
        ' Only triangle58_1's own MouseMoveEvent reaches this handler, through its Handles clause.
        triangle58_1.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' Top 1 or less takes priority over the Left test.
                If triangle58_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_1.Top + 1
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left grows by one per event while Y tracks the pointer.
                    formNewPos.X = triangle58_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The edge branches do not reach this forced redraw.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle58_2_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_2.MouseMoveEvent
        ' triangle58_2 is raised on every move over it, whatever the button state.
        triangle58_2.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                If triangle58_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step builds on the piece's own Top.
                    formNewPos.Y = triangle58_2.Top + 1
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle58_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come from the pointer here, and the shared fields record
                    ' this piece as the last one moved.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle58_3_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_3.MouseMoveEvent
        ' The move handler for triangle58_3 runs the same raise, test and place steps.
        triangle58_3.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' A Top of 1 becomes 2 here, and free movement resumes on the next event.
                If triangle58_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_3.Top + 1
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Both edges are handled one axis per event, never both at once.
                    formNewPos.X = triangle58_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is redrawn after each free move of triangle58_3.
                    Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle58_4_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_4.MouseMoveEvent
        ' The move handler for triangle58_4 raises its piece before any test.
        triangle58_4.BringToFront()
        If eventArgs.button = 1 Then
            If _mouseDown Then
                ' At Top 0 the Y sequence over three events is 1, 2, then free movement.
                If triangle58_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_4.Top + 1
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With Left at 1 or less and Top above 1, only X creeps inward.
                    formNewPos.X = triangle58_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' For example, a pointer at Panel1 point (75, 40) sets the piece's Location to
                    ' (75, 40).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only free movement of triangle58_4 forces this full-form redraw.
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
