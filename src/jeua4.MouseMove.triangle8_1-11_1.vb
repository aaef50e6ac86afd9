' Lets the user drag each triangle picture control around Panel1. Every tile's MouseMove handler
' first raises the tile. Then, while the event reports button value 1 and the shared _mouseDown
' flag is set, it places the tile's top-left corner at the pointer's position in Panel1's client
' coordinates. When the tile's Top, or else its Left, is 1 or less, that axis is instead pushed
' one pixel inward per event while the other axis follows the pointer. Every handler writes the
' same shared fields formNewPos, MouseNewPos, formPos and MouseCurrentPos, so whichever tile
' handled the latest event decides their values. Only the free-move branch of each handler calls
' Me.Refresh.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

#Region "Evènements de déplacement des triangles"
    ''' <summary>
    ''' Moves triangle8_1 with the pointer while the left button is held. Every handler below
    ''' repeats this body for its own tile. All of them share the five position fields; an edge
    ''' nudge starts from the tile's own Top or Left.
    ''' </summary>
    Private Sub triangle8_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_1.MouseMoveEvent
        ' Raising the tile happens before either button check. Every move event over it, even with
        ' no button pressed, therefore puts it above its siblings, and a tile dragged across
        ' others stays on top while it moves.
        triangle8_1.BringToFront()
        ' The test is an exact equality, so only a button value of 1 continues. A combined value
        ' such as 3 leaves the tile where it is.
        If e.button = 1 Then
            ' _mouseDown is only read here, never set, so both it and the button value must agree
            ' before any position field is touched. With the flag clear, the event just raises the
            ' tile.
            If _mouseDown Then
                ' The top edge is tested before the left edge. A tile in the top-left corner
                ' therefore gets only the vertical nudge on that move, while its X still follows
                ' the pointer. The test compares the tile's Top with Panel1's top edge plus one
                ' pixel.
                If (triangle8_1.Top <= 1) Then
                    ' MousePosition is in screen coordinates, and PointToClient turns it into
                    ' Panel1's client coordinates. That point becomes the tile's Location
                    ' unchanged, so the tile's corner meets the pointer only when the tile's
                    ' parent uses the same client coordinates as Panel1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the pointer here. It grows by one from the tile's own Top.
                    ' Example: the tile at (120, 0) with the pointer at (300, 0) gives a new
                    ' location of (300, 1). Each further move pushes the tile down one more pixel
                    ' until the test above fails.
                    formNewPos.Y = triangle8_1.Top + 1
                    ' formNewPos is a Point, a value type, so Location receives a copy. Later
                    ' writes to formNewPos by any handler do not move this tile.
                    triangle8_1.Location = formNewPos
                    ' formPos and MouseCurrentPos take the new location and the pointer position;
                    ' none of these handlers reads either of them.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle8_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The left nudge cycles when the pointer stays on the border. With the pointer
                    ' at X 0, the tile goes from Left 0 to 1, then to 2. There the test fails, the
                    ' free branch sets Left back to 0, and the cycle starts again.
                    formNewPos.X = triangle8_1.Left + 1
                    ' Mirror of the top case: X grows by one from the tile's own Left while Y follows
                    ' the pointer. Example: the tile at (1, 80) with the pointer at (0, 200) gives
                    ' (2, 200).
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Free move: the tile's top-left corner is set to MousePosition in Panel1's
                    ' coordinates, so the pointer sits on that corner rather than on the point where the tile
                    ' was grabbed.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its child controls at once; the two edge
                    ' branches above change Location without this call.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as triangle8_1, applied to triangle8_2. Its edge nudges start from its own
    ''' Top or Left.
    ''' </summary>
    Private Sub triangle8_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_2.MouseMoveEvent
        ' Runs on every move over triangle8_2, pressed or not, so this tile is put in front of the
        ' sibling controls it overlaps.
        triangle8_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test also holds for a negative Top. A tile at Top -7 climbs one pixel per
                ' event (-6, -5 and so on) and needs nine events to reach Top 2, where the free
                ' branch takes over again.
                If (triangle8_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because Y comes from Top and not from the pointer, dragging upward while the
                    ' tile is in this branch has no vertical effect. The tile only creeps downward
                    ' until its Top is 2.
                    formNewPos.Y = triangle8_2.Top + 1
                    triangle8_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle8_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle8_2.Left + 1
                    ' Y follows the pointer even while X is pinned to Left + 1, so the tile slides
                    ' vertically along the left edge during the nudge.
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint after a free move only; the top and left branches change Location
                    ' without it.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle8_3 with the body of triangle8_1 aimed at this tile: raise it,
    ''' then, with button 1 and _mouseDown, nudge it off the top or left edge or move its corner to
    ''' the pointer.
    ''' </summary>
    Private Sub triangle8_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_3.MouseMoveEvent
        triangle8_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Corner case traced: triangle8_3 at (0, 0) with the pointer at (50, 60) goes to
                ' (50, 1), then to (50, 2) if the pointer stays. At Top 2 the left test sees Left
                ' 50, and the free branch puts the tile at (50, 60).
                If (triangle8_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The increment reads triangle8_3.Top, the tile's own position, not
                    ' formNewPos, which every handler shares and which may still hold another
                    ' tile's last location.
                    formNewPos.Y = triangle8_3.Top + 1
                    triangle8_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle8_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' When the top test failed but Left is 1 or less, X advances one pixel. A Left
                    ' of 1 becomes 2, and the next event falls through to the free move.
                    formNewPos.X = triangle8_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Same repaint rule as the other handlers: only after a free move.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle8_4, built like the others; only the control it raises, tests and
    ''' moves differs.
    ''' </summary>
    Private Sub triangle8_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_4.MouseMoveEvent
        triangle8_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is tested first, so a tile touching both edges gets no horizontal nudge
                ' until its Top has climbed to 2.
                If (triangle8_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 and the pointer at (40, 300) give (40, 2); the pointer's Y of
                    ' 300 is ignored on this event.
                    formNewPos.Y = triangle8_4.Top + 1
                    triangle8_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle8_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A negative Left is nudged the same way: Left -3 becomes -2, with Y taken
                    ' from the pointer.
                    formNewPos.X = triangle8_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint only on the free-move path.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle8_5, same three cases and shared fields as triangle8_1.
    ''' </summary>
    Private Sub triangle8_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_5.MouseMoveEvent
        ' Whichever tile receives the move event is raised. Moving the pointer from one
        ' overlapping tile onto another's visible part swaps their order without a click.
        triangle8_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Both edge tests use the tile's position from before this event. A tile left at
                ' Top 1 last time is caught once more and ends at Top 2.
                If (triangle8_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_5.Top + 1
                    triangle8_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle8_5.Left <= 1) Then
                    ' MouseNewPos is refreshed in every branch, so the shared pointer field holds
                    ' this event's pointer position whichever branch ran.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle8_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With the pointer at (210, 95) in Panel1's coordinates, the tile's top-left
                    ' corner goes to (210, 95). A tile grabbed near its centre therefore jumps
                    ' until its corner sits under the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle8_6; same three cases and the same shared fields as triangle8_1.
    ''' </summary>
    Private Sub triangle8_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_6.MouseMoveEvent
        triangle8_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' At Top 1 exactly the test still holds, so the lowest Top that leaves this branch
                ' is 2.
                If (triangle8_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_6.Top + 1
                    triangle8_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle8_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left 0 gives X 1 here; the pointer's X is ignored until Left reaches 2.
                    formNewPos.X = triangle8_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle8_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_1 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle9_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_1.MouseMoveEvent
        triangle9_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A grab with the tile already at Top 0 and the pointer at (90, 140) gives (90,
                ' 1). Only X jumps to the pointer on this event.
                If (triangle9_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_1.Top + 1
                    triangle9_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle9_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X comes from Left + 1 and Y from the pointer: Left 1 with the pointer at (5,
                    ' 60) gives (2, 60).
                    formNewPos.X = triangle9_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_2 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle9_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_2.MouseMoveEvent
        triangle9_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The edge tests look only at Top and Left. Nothing here compares the right or
                ' bottom edges with Panel1's size, so the free branch can place the tile wherever
                ' the pointer goes.
                If (triangle9_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 0 becomes 1 on this event, however far above the panel the pointer has
                    ' been dragged.
                    formNewPos.Y = triangle9_2.Top + 1
                    triangle9_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle9_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle9_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_3 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle9_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_3.MouseMoveEvent
        triangle9_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' If both Top and Left are 1 or less, only this branch runs. Left is then set from
                ' the pointer, so it can stay at or below 1 while Top climbs.
                If (triangle9_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_3.Top + 1
                    triangle9_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle9_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left 0 with the pointer at (0, 75) gives (1, 75), then (2, y) on the next
                    ' event; after that the free branch uses the pointer's X again.
                    formNewPos.X = triangle9_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_4 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle9_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_4.MouseMoveEvent
        triangle9_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Example: Top -2 with the pointer at (130, 10) gives (130, -1); three more events
                ' bring Top to 2, and the free branch then uses the pointer's Y.
                If (triangle9_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_4.Top + 1
                    triangle9_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle9_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only Left is consulted for X here, so the pointer's X has no effect until
                    ' Left is above 1.
                    formNewPos.X = triangle9_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_5 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle9_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_5.MouseMoveEvent
        triangle9_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Each branch writes all four shared position fields, so their values after an
                ' event never depend on which branch ran before it.
                If (triangle9_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_5.Top + 1
                    triangle9_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle9_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left 1 with the pointer at (-20, 44) gives (2, 44), even though the
                    ' pointer lies left of Panel1.
                    formNewPos.X = triangle9_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_6 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle9_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_6.MouseMoveEvent
        triangle9_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A tile resting at Top 0 is moved on its first drag event even if the pointer has
                ' not left it: its Y becomes 1.
                If (triangle9_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_6.Top + 1
                    triangle9_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle9_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left 0 with the pointer at (3, 220) gives (1, 220).
                    formNewPos.X = triangle9_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle9_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_1 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle10_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_1.MouseMoveEvent
        triangle10_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is read before Location changes, so the nudge is always one pixel past the
                ' position this event started from.
                If (triangle10_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_1.Top + 1
                    triangle10_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle10_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle10_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_2 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle10_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_2.MouseMoveEvent
        triangle10_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle10_2.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 0 with the pointer at (75, 0) gives (75, 1), then (75, 2), and
                    ' the free branch then returns it to (75, 0).
                    formNewPos.Y = triangle10_2.Top + 1
                    triangle10_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle10_2.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle10_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_3 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle10_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_3.MouseMoveEvent
        triangle10_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle10_3.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_3.Top + 1
                    triangle10_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle10_3.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left -1 with the pointer at (0, 12) gives (0, 12) — X is -1 + 1 =
                    ' 0, and Y comes from the pointer.
                    formNewPos.X = triangle10_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_4 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle10_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_4.MouseMoveEvent
        triangle10_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Because the button is tested as exactly 1 before this point, a drag that gains a
                ' second pressed button stops moving the tile at once.
                If (triangle10_4.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_4.Top + 1
                    triangle10_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle10_4.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle10_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_5 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle10_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_5.MouseMoveEvent
        triangle10_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle10_5.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_5.Top + 1
                    triangle10_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle10_5.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle10_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer's position is used directly with no offset from the grab point,
                    ' so the tile's corner, not the grab spot, tracks the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_6 following the triangle8_1 pattern.
    ''' </summary>
    Private Sub triangle10_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_6.MouseMoveEvent
        triangle10_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If (triangle10_6.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 with the pointer at (400, 90) gives (400, 2); the next event
                    ' takes the free branch and sets (400, 90) if the pointer has not moved.
                    formNewPos.Y = triangle10_6.Top + 1
                    triangle10_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle10_6.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle10_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle10_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as triangle8_1, applied to triangle11_1. Hovering alone brings it to the
    ''' front, and its edge nudges start from its own Top or Left.
    ''' </summary>
    Private Sub triangle11_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_1.MouseMoveEvent
        triangle11_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Same ordering as the other tiles: Top is checked first. A tile at (1, 1) with
                ' the pointer at (60, 60) goes to (60, 2), and only then to the free position.
                If (triangle11_1.Top <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_1.Top + 1
                    triangle11_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (triangle11_1.Left <= 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left 0 with the pointer at (0, 150) gives (1, 150).
                    formNewPos.X = triangle11_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every handler, only this free-move branch repaints the form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

End Class
