' Lets the user drag triangle tiles across Panel1 with the left mouse button, with one
' MouseMoveEvent handler per tile and every handler following the same rules. On each event a
' handler raises its tile to the front. Only while e.button is 1 and the shared _mouseDown flag is
' True does it read the pointer in Panel1 coordinates and move the tile there. A tile whose Top is
' at most 1 keeps the pointer's X but steps down one pixel per event. Failing that, a tile whose
' Left is at most 1 keeps the pointer's Y and steps right one pixel per event. The handlers share
' the fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so those fields hold whatever
' the last moved tile wrote.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ' accéder à position pointeur

    ' acceder à la position de la fenetre

    'variable pour la créateur du déplacement

    Private Sub triangle1_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_5.MouseMoveEvent
        ' BringToFront runs before any button test, so even a plain hover over the tile lifts it
        ' above its siblings in the z-order.
        triangle1_5.BringToFront()
        If (e.button = 1) Then 'left button==1
            ' The event's button and the shared _mouseDown flag must both agree before the tile
            ' moves; with the flag False, a left-button move is ignored.
            If _mouseDown = True Then

                ' Top is tested before Left, so a tile in the corner, for example at (0, 0), takes
                ' this branch and first creeps down. Any Top at or below 1, negative values
                ' included, lands here.
                If triangle1_5.Top <= 1 Then
                    ' MousePosition is read fresh on each event and converted to Panel1 coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X follows the pointer unchecked in this branch, so Left is not held back
                    ' here; a pointer at x -10 puts the tile at (-10, Top + 1).
                    formNewPos.X = MouseNewPos.X
                    ' Y grows by 1 from the tile's own Top, not from the pointer, so while
                    ' the test above holds the tile creeps down one pixel per mouse event.
                    ' Example: the tile at (200, 0) with the pointer at x 230 gives (230, 1).
                    formNewPos.Y = triangle1_5.Top + 1
                    ' Assigning Location sets the tile's top-left corner to the computed point, so
                    ' the pointer's offset inside the tile is not kept during the drag.
                    triangle1_5.Location = formNewPos
                    ' The new position goes into the shared formPos field; every handler writes
                    ' that same field, so it holds the position of the last tile moved.
                    formPos = formNewPos

                    ' MouseCurrentPos records the pointer read by this event, not the tile's
                    ' position, and in this branch the two differ in Y.
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle1_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top branch: X grows by 1 from the tile's own Left
                    ' while Y follows the pointer. Example: the tile at (1, 80) with the pointer
                    ' at y 95 gives (2, 95).
                    formNewPos.X = triangle1_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Once a move lifts Left above 1, the tile leaves this branch: after (1, 80)
                    ' becomes (2, 95), the next event finds Left 2 and falls through to the free
                    ' branch.
                    triangle1_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' In the free branch both coordinates come from the pointer, so a tile at
                    ' (200, 150) with the pointer at (240, 170) jumps to (240, 170).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Refresh repaints the form and its children at once, and it is called only in
                    ' this free branch, not in the two edge branches.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle1_6 by the same three-branch rule; only the control named in the Handles
    ''' clause and in the body differs, so a change made here has to be repeated in each sibling
    ''' handler to keep the tiles alike.
    ''' </summary>
    Private Sub triangle1_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_6.MouseMoveEvent
        triangle1_6.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                ' Example: triangle1_6 at (120, 1) with the pointer at (130, 40) still counts as
                ' at the top and goes to (130, 2); the next event sees Top 2 and moves on to the
                ' Left test.
                If triangle1_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle1_6.Top + 1
                    triangle1_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle1_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A tile with Left 0 and Top 50, with the pointer at (300, 60), goes to (1,
                    ' 60); one more event gives Left 2, which ends this branch.
                    formNewPos.X = triangle1_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Refresh paints synchronously, so each free-branch move is drawn before the
                    ' next mouse event is handled.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the MouseMoveEvent of the AxTransPicture wrapper for triangle2_1, whose argument
    ''' reports the button as the number e.button rather than a MouseButtons value.
    ''' </summary>
    Private Sub triangle2_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_1.MouseMoveEvent
        triangle2_1.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                ' Top is read from the control before it is moved, so the test reflects where the
                ' previous event left the tile.
                If triangle2_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The +1 starts from the tile's own Top.
                    formNewPos.Y = triangle2_1.Top + 1
                    triangle2_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_1.Left <= 1 Then
                    ' This branch is reached only when Top is above 1, so here the tile is held
                    ' near the left edge but moves freely up and down.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle2_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' Each branch reads MousePosition afresh, so the pointer is sampled when the
                    ' handler runs.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle2_2; every branch sets both coordinates of formNewPos and overwrites
    ''' MouseNewPos before using them, so no value from an earlier event leaks into the new
    ''' position.
    ''' </summary>
    Private Sub triangle2_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_2.MouseMoveEvent
        triangle2_2.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                ' A Top of exactly 1 still takes this branch: (70, 1) with the pointer at x 90
                ' becomes (90, 2).
                If triangle2_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle2_2.Top + 1
                    triangle2_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle2_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' Reaching here needs both Top and Left above 1 as the tile stood before this
                    ' move, even if the pointer now lies near an edge.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' A drop to Top 0 here, with the pointer at (50, 0), sends the next event into
                    ' the top branch, which then nudges the tile down to Top 1.
                    triangle2_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle2_3 under the same rules; nothing moves unless the left button and the
    ''' _mouseDown flag are both set when the event arrives.
    ''' </summary>
    Private Sub triangle2_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_3.MouseMoveEvent
        triangle2_3.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle2_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is one pixel per event, so how fast the tile leaves the top strip
                    ' depends on how many move events arrive, not on how far the pointer travels.
                    formNewPos.Y = triangle2_3.Top + 1
                    triangle2_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle2_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' MousePosition is in screen coordinates and PointToClient turns it into
                    ' Panel1's client coordinates, so where the window sits on screen does not
                    ' change where the tile lands.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle2_4; every branch ends by storing the new position in formPos and then the
    ''' pointer in MouseCurrentPos.
    ''' </summary>
    Private Sub triangle2_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_4.MouseMoveEvent
        triangle2_4.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle2_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top here is the tile's current value, so two events in a row that start at
                    ' Top 0 give 1 and then 2.
                    formNewPos.Y = triangle2_4.Top + 1
                    triangle2_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left + 1 is computed from the tile itself, so a tile at Left -5, with Top
                    ' above 1, walks right one pixel per event and reaches 2 seven events later.
                    formNewPos.X = triangle2_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The free branch sets Location before Refresh, so the repaint shows the tile
                    ' at its new place.
                    triangle2_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle2_5; because BringToFront comes first, the dragged tile is drawn above any
    ''' other tile it passes over.
    ''' </summary>
    Private Sub triangle2_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_5.MouseMoveEvent
        triangle2_5.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                ' Because Top is tested before Left, a tile at (-3, 0) moves down rather than
                ' right: the pointer at x 40 gives (40, 1).
                If triangle2_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle2_5.Top + 1
                    triangle2_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle2_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' No bound keeps the tile inside Panel1 in this branch; the position is
                    ' exactly the converted pointer, negative values included.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle2_6 by testing the top, left and free cases in that order, and at most one
    ''' branch runs per event.
    ''' </summary>
    Private Sub triangle2_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_6.MouseMoveEvent
        triangle2_6.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle2_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y never follows the pointer in this branch: with the pointer at (80, 300)
                    ' and Top 0, the tile goes to (80, 1).
                    formNewPos.Y = triangle2_6.Top + 1
                    triangle2_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X never follows the pointer in this branch: Left 1 with the pointer at (250,
                    ' 40) gives (2, 40).
                    formNewPos.X = triangle2_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle3_1; sender is not read, and every statement names the control directly.
    ''' </summary>
    Private Sub triangle3_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_1.MouseMoveEvent
        triangle3_1.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                ' The edge test uses the tile's corner, not the pointer, so grabbing the tile near
                ' the top triggers this branch only when Top itself is at most 1.
                If triangle3_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle3_1.Top + 1
                    triangle3_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle3_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' Example: the pointer at (15, 15) puts the tile at (15, 15); both coordinates
                    ' exceed 1, so the next event stays in the free branch.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle3_2; the three branches differ only in which coordinate is replaced by the
    ''' tile's own edge value plus one.
    ''' </summary>
    Private Sub triangle3_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_2.MouseMoveEvent
        triangle3_2.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle3_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle3_2 at (60, -2) with the pointer at (75, 20) goes to (75,
                    ' -1); one more event gives Top 0, and two more give Top 2.
                    formNewPos.Y = triangle3_2.Top + 1
                    triangle3_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle3_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle3_3; with _mouseDown False the method ends after BringToFront and none of the
    ''' shared fields change.
    ''' </summary>
    Private Sub triangle3_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_3.MouseMoveEvent
        triangle3_3.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle3_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle3_3.Top + 1
                    triangle3_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: (0, 200) with the pointer at (400, 210) gives (1, 210), since Top
                    ' 200 fails the first test.
                    formNewPos.X = triangle3_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Refresh is called on the form (Me), so it redraws the whole window, not only
                    ' Panel1.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle3_4; in every branch MouseNewPos is assigned before formNewPos, because
    ''' formNewPos takes one or both of its coordinates from it.
    ''' </summary>
    Private Sub triangle3_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_4.MouseMoveEvent
        triangle3_4.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle3_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle3_4 at (90, 1) with the pointer far below, at (95, 400),
                    ' still only reaches (95, 2) on this event.
                    formNewPos.Y = triangle3_4.Top + 1
                    triangle3_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle3_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: the pointer at (33, 44) gives Location (33, 44); formPos and
                    ' MouseCurrentPos then hold that same point.
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle3_5 with the same edge rules; the tests run on every qualifying event, so a
    ''' tile left sitting at an edge moves again as soon as it is dragged.
    ''' </summary>
    Private Sub triangle3_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_5.MouseMoveEvent
        triangle3_5.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle3_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' While this branch runs, MouseCurrentPos and formPos differ in Y; for
                    ' example, the pointer at (10, 300) with Top 0 gives formPos (10, 1).
                    formNewPos.Y = triangle3_5.Top + 1
                    triangle3_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This branch never lowers Left: it always writes Left + 1, so a tile here can
                    ' only move right by one per event.
                    formNewPos.X = triangle3_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle3_6; the _mouseDown check sits inside the button check, so both conditions are
    ''' evaluated in that order on every move event.
    ''' </summary>
    Private Sub triangle3_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_6.MouseMoveEvent
        triangle3_6.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle3_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle3_6 at (5, 0) with the pointer at (500, 10) goes to (500,
                    ' 1), leaving the left edge in a single event.
                    formNewPos.Y = triangle3_6.Top + 1
                    triangle3_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle3_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' In the free branch the tile can be placed at Left 0 or Top 0, and the edge
                    ' branches then take over on the following event.
                    triangle3_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The drag rules are those of triangle1_5's handler.
    ''' </summary>
    Private Sub triangle4_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_1.MouseMoveEvent
        ' Raising triangle4_1 on every event also puts it above any tile that an earlier handler
        ' raised.
        triangle4_1.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle4_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 1 yields 2 here, which is the first value that fails the Top test on the
                    ' next event.
                    formNewPos.Y = triangle4_1.Top + 1
                    triangle4_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle4_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: the pointer at (2, 2) lands the tile at (2, 2), just past both edge
                    ' thresholds, so the next event stays free.
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle4_2; its edge branches do not call Refresh, so only the free branch forces a
    ''' full repaint.
    ''' </summary>
    Private Sub triangle4_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_2.MouseMoveEvent
        triangle4_2.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle4_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle4_2 at (40, 0) with the pointer at (41, 1) becomes (41, 1),
                    ' which is still inside the top band for the next event.
                    formNewPos.Y = triangle4_2.Top + 1
                    triangle4_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: triangle4_2 at (0, 30) with the pointer at (60, 35) becomes (1,
                    ' 35); the next event gives (2, y).
                    formNewPos.X = triangle4_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle4_3; the button test compares with 1 only, so a left-button drag combined with
    ''' another button, if reported as a different number, does not move the tile.
    ''' </summary>
    Private Sub triangle4_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_3.MouseMoveEvent
        triangle4_3.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle4_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -1 gives 0, then 1, then 2 over three events, before the Left
                    ' test or the free branch is reached.
                    formNewPos.Y = triangle4_3.Top + 1
                    triangle4_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle4_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Here both coordinates of the tile come straight from the converted pointer,
                    ' for example (120, 240) from a pointer at (120, 240).
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle4_4; each event recomputes the position from scratch, without using any offset
    ''' stored from an earlier event.
    ''' </summary>
    Private Sub triangle4_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_4.MouseMoveEvent
        triangle4_4.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle4_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle4_4 at (300, 1) with the pointer at (10, 1) goes to (10,
                    ' 2): the tile jumps sideways but only one pixel down.
                    formNewPos.Y = triangle4_4.Top + 1
                    triangle4_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left -2 becomes -1 here, and Y is copied from the pointer
                    ' unchanged.
                    formNewPos.X = triangle4_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle4_5 by the same rule as the other handlers, and the three branches are
    ''' mutually exclusive.
    ''' </summary>
    Private Sub triangle4_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_5.MouseMoveEvent
        triangle4_5.BringToFront()
        If (e.button = 1) Then 'left button==1
            If _mouseDown = True Then

                If triangle4_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: triangle4_5 at (0, 0) with the pointer at (0, 0) goes to (0, 1);
                    ' the next event gives (0, 2), and the one after that enters the Left branch.
                    formNewPos.Y = triangle4_5.Top + 1
                    triangle4_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: continuing from (0, 2) with the pointer at (0, 2), the tile goes to
                    ' (1, 2), then (2, 2), and then to the free branch.
                    formNewPos.X = triangle4_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Refresh is the last step of the free branch, after the shared fields have
                    ' been updated, so nothing in the repaint sees a half-set position.
                    Me.Refresh()

                End If
            End If
        End If
    End Sub

End Class
