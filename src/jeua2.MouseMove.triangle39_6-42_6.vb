' Lets the user drag triangle pieces around Panel1 with the left mouse button, with one MouseMove
' handler per piece and every handler following the same steps. Each handler first raises its
' piece in the z-order. Then, only while e.button is 1 and the shared _mouseDown flag is True, it
' converts the screen cursor into Panel1 client coordinates and puts the piece's top-left corner
' there. A piece whose Top or Left is 1 or less is instead nudged one pixel inward on that axis,
' while the other axis follows the cursor. All handlers write into the same form fields
' formNewPos, MouseNewPos, formPos and MouseCurrentPos, so those hold whatever the last moved
' piece left in them; _mouseDown is only read here, so it must already be True when move events
' arrive for any drag to happen.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region "Drag Drop Form"

    ''' <summary>
    ''' Moves triangle39_6 for one mouse-move event; it returns nothing and acts only through the
    ''' piece's Location and the shared position fields.
    ''' </summary>
    Private Sub triangle39_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_6.MouseMoveEvent
        ' This runs before any button check, so just passing the cursor over the piece with no
        ' button held still brings it in front of overlapping pieces.
        triangle39_6.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            ' Both conditions are needed: e.button must be 1 and _mouseDown must be True. A False
            ' flag makes the event do nothing beyond the z-order change above.
            If _mouseDown Then 'this is when it is actually moving 
                ' Top is tested before Left, so a piece at the top-left corner takes this branch,
                ' where only Y is nudged and X follows the cursor. For example, Top 0 and Left 0
                ' with the cursor at (-3, 50) in Panel1 coordinates gives a Location of (-3, 1).
                If triangle39_6.Top <= 1 Then
                    ' MousePosition is in screen coordinates; PointToClient turns it into Panel1's
                    ' coordinate space so it can be stored as the piece's Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the cursor and grows by one pixel per move event from the piece's
                    ' own Top. For example, 0 becomes 1, then 2, for as long
                    ' as the piece's Top stays within one pixel of Panel1's top.
                    formNewPos.Y = triangle39_6.Top + 1
                    triangle39_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated in every branch, so after any
                    ' accepted move they equal the new Location and the cursor point used for it.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, an X of 0 becomes 1 on the next move event, and 2 on the one
                    ' after, while the piece's Left stays within one pixel of Panel1's left.
                    formNewPos.X = triangle39_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In free movement the piece's top-left corner goes exactly under the cursor,
                    ' so the offset at which the piece was grabbed is not kept. For example, a
                    ' cursor at (120, 80) in Panel1 coordinates puts the piece at Left 120, Top
                    ' 80.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint runs after the new Location is set, and only in this branch, so
                    ' the edge nudges above move the piece without forcing a full form repaint.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_1 with the same three branches as the other handlers, but it repaints at
    ''' different points.
    ''' </summary>
    Private Sub triangle40_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_1.MouseMoveEvent
        triangle40_1.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                ' Unlike the other handlers, this one repaints before choosing a branch. Every
                ' dragging event repaints, edge nudges included, and the repaint shows the layout
                ' from before this move.
                Me.Refresh()
                If triangle40_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A Top of -2 becomes -1 here, then 0, 1 and 2 on later events; after that,
                    ' the Left test decides the branch.
                    formNewPos.Y = triangle40_1.Top + 1
                    triangle40_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle40_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This second repaint also comes before the move, so the free branch repaints
                    ' twice per event and neither repaint follows the new Location.
                    Me.Refresh()
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_2 with the same three branches as triangle39_6, repainting only after a
    ''' free move.
    ''' </summary>
    Private Sub triangle40_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_2.MouseMoveEvent
        triangle40_2.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                ' Top 1 still counts as the edge: it gives a next Y of 2, and the nudge stops on
                ' the following event.
                If triangle40_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_2.Top + 1
                    triangle40_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle40_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Both coordinates come from the cursor here, so the piece lands wherever the
                    ' pointer is, including past Panel1's right or bottom side.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_3. formNewPos is a shared field, not a local, but every branch sets both X
    ''' and Y before it is used, so nothing left by another handler's event carries over.
    ''' </summary>
    Private Sub triangle40_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_3.MouseMoveEvent
        triangle40_3.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                ' Left is not checked in this branch, so X can become 0 or negative if the cursor
                ' is left of Panel1.
                If triangle40_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_3.Top + 1
                    triangle40_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X comes from the piece, not the cursor, so horizontal mouse motion is
                    ' ignored until Left reaches 2. For example, Left 1 gives X 2, and the next
                    ' event follows the cursor again if Top is above 1.
                    formNewPos.X = triangle40_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_4. Only the top and left limits are tested, each against 1, before the
    ''' piece follows the cursor.
    ''' </summary>
    Private Sub triangle40_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_4.MouseMoveEvent
        triangle40_4.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                ' The comparison is with 1, not 0, so a piece resting at Top 1 is still pushed
                ' down to 2.
                If triangle40_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_4.Top + 1
                    triangle40_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle40_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repainting after the Location change redraws both the area the piece left
                    ' and the area it now covers.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_5. e.button is compared with the single value 1, so an event with any other
    ''' button value does nothing beyond BringToFront.
    ''' </summary>
    Private Sub triangle40_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_5.MouseMoveEvent
        triangle40_5.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle40_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes from Top, so the vertical cursor position is dropped for this event;
                    ' a cursor at Y 300 still gives Y = Top + 1.
                    formNewPos.Y = triangle40_5.Top + 1
                    triangle40_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For Left 0 and Top 10 with the cursor at (40, 60), this gives a Location of
                    ' (1, 60).
                    formNewPos.X = triangle40_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_6. MouseNewPos is read fresh from the cursor in every branch, so the result
    ''' never depends on the cursor point stored by an earlier event.
    ''' </summary>
    Private Sub triangle40_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_6.MouseMoveEvent
        triangle40_6.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle40_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A Top of -1 becomes 0 here; it takes three more events, through 1 and 2,
                    ' before this branch stops applying.
                    formNewPos.Y = triangle40_6.Top + 1
                    triangle40_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This branch is reached only with Top at 2 or more, so a nudge here never
                    ' changes Y away from the cursor.
                    formNewPos.X = triangle40_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_1. Location is assigned once per event with a single point, so Left and Top
    ''' change together in one move.
    ''' </summary>
    Private Sub triangle41_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_1.MouseMoveEvent
        triangle41_1.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle41_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With Top 1 and Left 1, only this nudge applies, so the next Location is
                    ' (cursor X, 2).
                    formNewPos.Y = triangle41_1.Top + 1
                    triangle41_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its children right away, so the piece is drawn
                    ' at its new place before the handler returns.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_2 using the same checks: button value, then _mouseDown, then top edge, left
    ''' edge, and free movement.
    ''' </summary>
    Private Sub triangle41_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_2.MouseMoveEvent
        triangle41_2.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle41_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y comes from the piece's own Top, so a series of these events moves
                    ' the piece down one pixel at a time even when the mouse is held still
                    ' vertically.
                    formNewPos.Y = triangle41_2.Top + 1
                    triangle41_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Horizontal nudging ignores the cursor X; only Y follows the pointer.
                    formNewPos.X = triangle41_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_3 in the same way as the handlers above it.
    ''' </summary>
    Private Sub triangle41_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_3.MouseMoveEvent
        triangle41_3.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                ' An exact Top of 1 or any smaller value, including negatives, selects this
                ' branch.
                If triangle41_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_3.Top + 1
                    triangle41_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The free branch needs both Top and Left at 2 or more as they stand before
                    ' this move.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_4. MousePosition is read when the handler runs, so the placement uses where
    ''' the pointer is at that moment.
    ''' </summary>
    Private Sub triangle41_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_4.MouseMoveEvent
        triangle41_4.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle41_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, with Top 0 and the cursor at (75, 200), the Location becomes
                    ' (75, 1).
                    formNewPos.Y = triangle41_4.Top + 1
                    triangle41_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_4.Location = formNewPos
                    ' formPos ends up equal to the Location just set, whichever branch ran.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_5 with the same branch order; swapping the Top and Left tests would change
    ''' which axis is nudged at the corner.
    ''' </summary>
    Private Sub triangle41_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_5.MouseMoveEvent
        triangle41_5.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle41_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_5.Top + 1
                    triangle41_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Left -1 and Top 30, X becomes 0 and Y follows the cursor.
                    formNewPos.X = triangle41_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This is the only place this handler repaints, so moves at the edges rely on
                    ' the Location change alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_6 with the shared drag steps and shared position fields.
    ''' </summary>
    Private Sub triangle41_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_6.MouseMoveEvent
        triangle41_6.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle41_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Only the piece's current Top feeds this value, so earlier values in formPos
                    ' play no part.
                    formNewPos.Y = triangle41_6.Top + 1
                    triangle41_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The piece's size is not used anywhere, so only its top-left corner is placed
                    ' relative to the cursor.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_1. The z-order change happens even when the rest of the handler does
    ''' nothing.
    ''' </summary>
    Private Sub triangle42_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_1.MouseMoveEvent
        triangle42_1.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle42_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With Top 1 and the cursor at (10, 400), the Location becomes (10, 2).
                    formNewPos.Y = triangle42_1.Top + 1
                    triangle42_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_1.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos keeps the Panel1-coordinate cursor point, not the screen
                    ' point.
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_2 with the same three branches and the same shared fields.
    ''' </summary>
    Private Sub triangle42_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_2.MouseMoveEvent
        triangle42_2.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle42_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_2.Top + 1
                    triangle42_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left 0 becomes 1 and Left 1 becomes 2, after which this piece follows the
                    ' cursor if Top is above 1.
                    formNewPos.X = triangle42_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint comes after both shared fields are updated, so anything drawn
                    ' during it sees the new values.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_3; it works on this piece only, though it writes the same fields as every
    ''' other handler.
    ''' </summary>
    Private Sub triangle42_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_3.MouseMoveEvent
        triangle42_3.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle42_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The cursor's X is still used in this branch, so the piece can slide sideways
                    ' along the top while it is being nudged down.
                    formNewPos.Y = triangle42_3.Top + 1
                    triangle42_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is the usual case once the piece is clear of the top and left limits.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_4 with the same rules as the handlers above.
    ''' </summary>
    Private Sub triangle42_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_4.MouseMoveEvent
        triangle42_4.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                ' A piece at Top 1 and Left 50 with the cursor at (60, 0) moves to (60, 2).
                If triangle42_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_4.Top + 1
                    triangle42_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This refresh runs only after a free move.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_5 in the same way as the other handlers.
    ''' </summary>
    Private Sub triangle42_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_5.MouseMoveEvent
        triangle42_5.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle42_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_5.Top + 1
                    triangle42_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The vertical position follows the cursor here, so a cursor above Panel1 can
                    ' set a negative Y that the Top test handles on the next event.
                    formNewPos.X = triangle42_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the free move only.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_6, the last piece handled here, with the same branch order and shared
    ''' fields.
    ''' </summary>
    Private Sub triangle42_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_6.MouseMoveEvent
        triangle42_6.BringToFront()
        If e.button = 1 Then 'left mouse pressed 
            If _mouseDown Then 'this is when it is actually moving 
                If triangle42_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A Top of 0 gives 1 here and then 2 on the next event, after which the Left
                    ' test decides the branch.
                    formNewPos.Y = triangle42_6.Top + 1
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in the other handlers, only the free branch repaints after moving.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region
End Class
