' Lets the user drag the picture controls triangle1_6 through triangle4_6 around Panel1 with the
' mouse, with one MouseMoveEvent handler per control and the same steps in each. Each handler
' first raises its control in z-order. It continues only while e.button is 1 and the form's
' _mouseDown flag is True. It then converts the screen pointer into Panel1 coordinates and places
' the control's top-left corner from that point. A control whose Top or Left is at most 1 is not
' placed freely on that axis but is stepped one pixel inward from where it is, so it works its way
' back into the panel one event at a time. All handlers write to the same form fields MouseNewPos,
' formNewPos, formPos and MouseCurrentPos, and none of them sets _mouseDown.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every pointer move reported by triangle1_6. The drag is gated inside by both the
    ''' event's button value and _mouseDown, which this handler only reads.
    ''' </summary>
    Private Sub triangle1_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_6.MouseMoveEvent
        ' BringToFront runs before any test, so even a pointer passing over the tile with no
        ' button held raises it above its siblings.
        triangle1_6.BringToFront()
        ' Only the exact value 1 lets the drag go on. Any other value returns with the tile
        ' unmoved and the shared position fields untouched.
        If e.button = 1 Then
            If _mouseDown Then

                ' The threshold allows one pixel: a tile Top of 1 creeps and
                ' 2 moves freely. The top test runs first, so a tile near both edges only creeps
                ' in Y.
                If triangle1_6.Top <= 1 Then
                    ' Control.MousePosition is in screen coordinates and is converted to Panel1's,
                    ' those of Location.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The converted pointer point is used as the tile's top-left corner with no
                    ' grab offset, so on the first move the tile's corner jumps to the pointer.
                    formNewPos.X = MouseNewPos.X
                    ' Y steps down by one from the tile's own Top instead of following the
                    ' pointer, while X follows the pointer. With the tile at (40, 0) and the
                    ' pointer at (120, 0), the tile goes to (120, 1).
                    formNewPos.Y = triangle1_6.Top + 1
                    triangle1_6.Location = formNewPos

                    ' Both shared fields are refreshed in every branch. After this event, formPos
                    ' equals the value given to Location and MouseCurrentPos holds the pointer in
                    ' Panel1 coordinates.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle1_6.Left <= 1 Then
                    ' In this branch the pointer's X is read but not used, so horizontal pointer
                    ' motion cannot move the tile until it has stepped past Left 1.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With the tile at (1, 10) and the pointer at (0, 300), the tile goes to
                    ' (2, 300).
                    formNewPos.X = triangle1_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    ' Neither edge test matched, so both axes follow the pointer: a pointer at
                    ' (250, 180) in Panel1 coordinates puts the tile's corner at exactly (250,
                    ' 180).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' No right or bottom bound is tested, so large X or Y values pass straight
                    ' through, and a pointer beyond the panel's right edge takes the tile with it.
                    ' A pointer at X = -30 puts the tile at Left -30, and from the next event the
                    ' Left branch steps it to -29, -28 and so on.
                    triangle1_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its children at once, and only this branch
                    ' calls it; the two edge branches move the tile without it.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle1_6, applied to triangle2_1. It shares the same position fields.
    ''' </summary>
    Private Sub triangle2_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_1.MouseMoveEvent
        ' Raising the tile on each move keeps triangle2_1 drawn above its siblings while its
        ' Location changes below.
        triangle2_1.BringToFront()
        If e.button = 1 Then
            ' The button value alone does not start a drag: _mouseDown, a form field read by every
            ' tile handler, must also be True.
            If _mouseDown Then

                ' A tile at (1, 1) matches this test before the Left test, so with the pointer at
                ' (90, 40) it goes to (90, 2) and not to (2, 40).
                If triangle2_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event adds only one pixel: a tile at Top -5 takes seven move events to
                    ' reach Top 2, after which the free branch follows the pointer again.
                    formNewPos.Y = triangle2_1.Top + 1
                    triangle2_1.Location = formNewPos

                    ' These fields belong to the form, not to the tile, so after this event they
                    ' describe triangle2_1 until another tile moves.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The step starts from the tile's own Left rather than the pointer's, so a
                    ' tile at Left -3 becomes -2 even if the pointer is still at X = -40.
                    formNewPos.X = triangle2_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' A pointer that leaves the panel above, say at Y = -20, puts the tile at Top
                    ' -20. From the next event on, the Top branch steps it back one pixel at a
                    ' time.
                    triangle2_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle2_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_2.MouseMoveEvent
        ' The z-order change happens even when the button test fails, so hovering over overlapping
        ' tiles reorders them.
        triangle2_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' The edge test compares the tile's Top with Panel1's top plus one pixel.
                If triangle2_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The pointer's Y is read but ignored here, so vertical pointer movement has
                    ' no effect until Top exceeds 1.
                    formNewPos.Y = triangle2_2.Top + 1
                    triangle2_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For triangle2_2 at (0, 60) with the pointer at (-15, 75), Top is 60, so this
                    ' branch runs and the tile goes to (1, 75).
                    formNewPos.X = triangle2_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Every branch writes both X and Y of formNewPos before Location is set, so
                    ' values left by another tile's handler never reach this tile.
                    triangle2_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' With the tile away from both edges, each drag event here costs a full
                    ' repaint of the form.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle2_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_3.MouseMoveEvent
        triangle2_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' A Top of exactly 1 still counts as the edge. The tile moves to Top 2, and the
                ' next event takes the free branch if Left is above 1.
                If triangle2_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle2_3.Top + 1
                    triangle2_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For a tile at (-8, 40), Top is above 1, so this branch steps Left from -8 to
                    ' -7 while Y follows the pointer.
                    formNewPos.X = triangle2_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Only Top and Left are ever compared; the tile's width and height play no
                    ' part, so a tile of any size is placed by its corner alone.
                    triangle2_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle2_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_4.MouseMoveEvent
        triangle2_4.BringToFront()
        If e.button = 1 Then
            ' When _mouseDown is False, the handler ends without touching MouseNewPos, formNewPos,
            ' formPos or MouseCurrentPos.
            If _mouseDown Then

                If triangle2_4.Top <= 1 Then
                    ' Control.MousePosition is read while the event is handled rather than taken
                    ' from the event arguments, so the tile follows where the pointer is now.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For triangle2_4 at (300, 0) with the pointer at (310, 25), the tile goes to
                    ' (310, 1).
                    formNewPos.Y = triangle2_4.Top + 1
                    triangle2_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle2_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Negative coordinates are taken as they are: a pointer at (-12, -7) places
                    ' the tile at (-12, -7), and the next event's Top test then starts the inward
                    ' steps.
                    triangle2_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle2_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_5.MouseMoveEvent
        triangle2_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle2_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Pointer movement in Y is ignored at the top edge, so dragging downward
                    ' cannot pull the tile away from Top 0 faster than one pixel per event.
                    formNewPos.Y = triangle2_5.Top + 1
                    triangle2_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The step is one pixel per event on this axis too: a tile at Left 0 reaches
                    ' Left 2 after two move events, then follows the pointer.
                    formNewPos.X = triangle2_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This is the only repaint in the handler; the edge branches above return
                    ' without calling it.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle2_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_6.MouseMoveEvent
        ' Each handler raises its own tile before testing anything, so the tile most recently
        ' hovered or dragged ends up on top.
        triangle2_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle2_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle2_6.Top + 1
                    ' The tile's X here is the pointer's X, so it can slide sideways along the top
                    ' edge freely while its Y steps down.
                    triangle2_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle2_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle2_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' A tile at (2, 2) matches neither edge test and follows the pointer. The edge
                    ' branches only take over once a move brings Top or Left down to 1 or less.
                    triangle2_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle3_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_1.MouseMoveEvent
        triangle3_1.BringToFront()
        If e.button = 1 Then
            ' The flag is read as it stands when the event arrives and is never changed in this
            ' handler.
            If _mouseDown Then

                If triangle3_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For triangle3_1 at (75, -4) with the pointer at (80, -9), Top is at most 1,
                    ' so the tile goes to (80, -3).
                    formNewPos.Y = triangle3_1.Top + 1
                    triangle3_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The pointer's Y is kept in this branch, so a tile pinned near the left edge
                    ' can still be dragged up and down at full speed.
                    formNewPos.X = triangle3_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh also repaints tiles that did not move, since it covers every child
                    ' control of the form.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle3_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_2.MouseMoveEvent
        triangle3_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle3_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because Y comes from the tile and not the pointer, a drag that stays above
                    ' the panel still brings the tile down by one pixel per event.
                    formNewPos.Y = triangle3_2.Top + 1
                    triangle3_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For triangle3_2 at (1, 200) with the pointer at (5, 210), the tile goes to
                    ' (2, 210). At Left 2, the next event follows the pointer on both axes.
                    formNewPos.X = triangle3_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    Private Sub triangle3_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_3.MouseMoveEvent
        triangle3_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' A tile at (-20, -20) takes this branch first: X follows the pointer and Y steps
                ' to -19, so the Left test is not reached until Top passes 1.
                If triangle3_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle3_3.Top + 1
                    triangle3_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This branch runs only once Top exceeds 1. A tile with Left -20 and Top 5
                    ' steps to Left -19, with Y taken from the pointer.
                    formNewPos.X = triangle3_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle3_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_4.MouseMoveEvent
        triangle3_4.BringToFront()
        ' Only value 1 passes. Other button values return at once and leave triangle3_4 where it
        ' is.
        If e.button = 1 Then
            If _mouseDown Then

                If triangle3_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For triangle3_4 at (140, 1) with the pointer at (60, 300), the tile goes to
                    ' (60, 2). A second event at the same pointer sends it to (60, 300) through
                    ' the free branch.
                    formNewPos.Y = triangle3_4.Top + 1
                    triangle3_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle3_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_4.Location = formNewPos

                    ' formPos is assigned after Location, from the same formNewPos value, so it
                    ' matches what the tile was just given.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This is the only call in the handler that forces painting.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle3_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_5.MouseMoveEvent
        ' The tile is raised first, so it is already above its siblings when Location changes
        ' below.
        triangle3_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle3_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For triangle3_5 at (40, 0), the tile reaches Top 2 after two events no
                    ' matter where the pointer is in Y.
                    formNewPos.Y = triangle3_5.Top + 1
                    triangle3_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For triangle3_5 at (-1, 90) with the pointer at (30, 95), the tile goes to
                    ' (0, 95); the pointer's X of 30 is not used.
                    formNewPos.X = triangle3_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The free branch sets both axes from the same converted pointer point, so the
                    ' tile's corner and the pointer coincide after this line.
                    triangle3_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle3_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_6.MouseMoveEvent
        triangle3_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle3_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A tile at Top 1 goes to Top 2 here even if the pointer is far below the
                    ' panel. Only the next event lets Y follow the pointer.
                    formNewPos.Y = triangle3_6.Top + 1
                    triangle3_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle3_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The Left step is independent of the pointer, so for triangle3_6 at (0, 50)
                    ' with the pointer at (400, 60) the tile goes to (1, 60), not (400, 60).
                    formNewPos.X = triangle3_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint runs once per free-branch event.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle4_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_1.MouseMoveEvent
        triangle4_1.BringToFront()
        If e.button = 1 Then
            ' _mouseDown is checked only after e.button, and both must hold on every single event,
            ' not just at the start of a drag.
            If _mouseDown Then

                If triangle4_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For triangle4_1 at (10, -2) with the pointer at (10, -50), the tile goes to
                    ' (10, -1), even though the pointer moved further up.
                    formNewPos.Y = triangle4_1.Top + 1
                    triangle4_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle4_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_1.Location = formNewPos

                    ' Both edge branches also record the pointer and the new position, so the
                    ' shared fields stay current even when the tile is only stepped.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh redraws the whole form, not just Panel1 or this tile.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle4_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_2.MouseMoveEvent
        triangle4_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Top is tested before Left, so a tile near both edges leaves the top edge first
                ' and only then leaves the left edge.
                If triangle4_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_2.Top + 1
                    triangle4_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The tile's own Left is the base here, so a tile starting at Left -6 needs
                    ' eight events to reach 2 and leave this branch.
                    formNewPos.X = triangle4_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' For triangle4_2 away from the edges with the pointer at (33, 77), the tile
                    ' lands at (33, 77).
                    triangle4_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub


    Private Sub triangle4_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_3.MouseMoveEvent
        triangle4_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' The edge test reads the tile's Top before any change in this event, so a tile
                ' that reaches Top 2 here is placed freely on the next event.
                If triangle4_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This edge step starts from the tile's own position.
                    formNewPos.Y = triangle4_3.Top + 1
                    triangle4_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For triangle4_3 at (1, 15) with the pointer at (-40, 20), the tile goes to
                    ' (2, 20).
                    formNewPos.X = triangle4_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Neither axis has an upper bound, so the tile can be left partly or wholly
                    ' outside Panel1's right or bottom edge.
                    triangle4_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle4_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_4.MouseMoveEvent
        triangle4_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' A tile dropped by the free branch at Top 0 stays pinned to one-pixel steps in Y
                ' until it reaches Top 2.
                If triangle4_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_4.Top + 1
                    triangle4_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X increases by exactly one per event in this branch. Y is the pointer's, so
                    ' a pointer at (3, 140) moves a tile at (-2, 30) to (-1, 140).
                    formNewPos.X = triangle4_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is repainted only here, after the tile and the shared fields have
                    ' all been updated.
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle4_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_5.MouseMoveEvent
        triangle4_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' For triangle4_5 at (0, 0), this branch matches first: with the pointer at (55,
                ' 12), the tile goes to (55, 1).
                If triangle4_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_5.Top + 1
                    triangle4_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Reached only when Top is above 1, so a tile at (0, 0) never takes this
                    ' branch until it has stepped down to Top 2.
                    formNewPos.X = triangle4_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The free branch is the only one where the pointer decides both coordinates.
                    triangle4_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

    Private Sub triangle4_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_6.MouseMoveEvent
        ' Raising triangle4_6 happens on every move event it receives, before the button and
        ' _mouseDown tests.
        triangle4_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle4_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For triangle4_6 at (120, -1) with the pointer at (130, 5), the tile goes to
                    ' (130, 0), and the next event steps it to (the pointer's X, 1).
                    formNewPos.Y = triangle4_6.Top + 1
                    triangle4_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle4_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For triangle4_6 at (1, 80) with the pointer at (0, 90), the tile goes to (2,
                    ' 90).
                    formNewPos.X = triangle4_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                Else

                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' As in every handler here, the pointer point becomes the tile's top-left
                    ' corner, and the Refresh below repaints the form once the shared fields are
                    ' updated.
                    triangle4_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If

            End If
        End If
    End Sub

End Class
