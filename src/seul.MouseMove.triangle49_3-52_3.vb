' Lets the user drag nineteen AxTransPicture pieces inside Panel1 with the left mouse button; each
' piece has its own MouseMoveEvent handler, and all of them have the same body. Each handler first
' raises its piece. It then acts only when the event reports button value 1 and the shared
' _mouseDown flag is True; this code reads that flag but never sets it. It reads the pointer from
' MousePosition, converts it to Panel1 client coordinates, and takes one of three cases: a
' one-pixel step near the top edge, a one-pixel step near the left edge, or a jump to the pointer.
' Every handler writes the same shared fields MouseNewPos, formNewPos, formPos and
' MouseCurrentPos.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The pointer location comes from MousePosition at the moment the handler runs, not from
    ''' coordinates carried in e. Only e.button is read from the event arguments.
    ''' </summary>
    Private Sub triangle49_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_3.MouseMoveEvent
        ' BringToFront runs before any button or flag test. So the piece moves to the top of its
        ' siblings' z-order even when the pointer merely passes over it with no button held.
        triangle49_3.BringToFront()
        ' In the ActiveX mouse-event convention the button value is a bit mask with 1 for the left
        ' button. Holding left together with another button gives a different value, so no move
        ' happens.
        If e.button = 1 Then
            ' _mouseDown is a single field for the whole form, not one per piece. Whichever piece
            ' receives move events while it is True gets moved.
            If _mouseDown = True Then
                ' The limit is Panel1's top edge. This case applies when the piece's Top
                ' is at most one pixel below it: a piece at Top 1 takes this
                ' case and one at 2 does not.
                If Not (triangle49_3.Top > 1) Then
                    ' PointToClient turns the screen position from MousePosition into Panel1
                    ' client coordinates. With Panel1's client origin at screen (100, 200) and the
                    ' pointer at (150, 260), the result is (50, 60).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Here Y ignores the pointer and steps down one pixel per move event, while X
                    ' still follows the pointer. For example, a Top of 0 becomes 1, then
                    ' 2 on the next event, until the top test stops matching.
                    formNewPos.Y = triangle49_3.Top + 1
                    ' Location is set with both coordinates in one assignment, so the piece moves
                    ' in a single step rather than once per axis.
                    triangle49_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are overwritten on every handled event, in all
                    ' three cases. They receive the location just applied and the pointer point
                    ' just read.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle49_3.Left > 1) Then
                    ' Left-edge case, reached only when the top test failed. It uses the same
                    ' one-pixel rule as above, with Left in place of Top.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X steps right one pixel per event and is taken from the piece's own Left rather than
                    ' the pointer, while Y follows the pointer.
                    formNewPos.X = triangle49_3.Left + 1
                    ' Y follows the pointer here and can put the piece back at Top 1 or less, so
                    ' the next event falls into the top case. Example: Left 0 with the pointer at
                    ' Y 0 gives (1, 0), and on the next event the top test matches.
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free movement puts the piece's top-left corner exactly at the pointer's
                    ' position in Panel1, with no offset for where inside the piece it was grabbed.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Worked sequence: a piece at (0, 0) with the pointer held at (40, 80). The
                    ' first event gives (40, 1) and the second (40, 2). The third finds Top 2 and
                    ' Left 40, so it takes this case and jumps to (40, 80).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Me.Refresh invalidates and at once repaints the form and its child controls.
                    ' Only this case calls it; the two edge cases do not.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle49_4 with the same three-way drag as triangle49_3; only the control
    ''' named in Handles and in the body differs.
    ''' </summary>
    Private Sub triangle49_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_4.MouseMoveEvent
        triangle49_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top is tested before any new position is computed, so the case depends on where
                ' the piece already is, not on where the pointer is. A pointer far below the edge
                ' still gives only a one-pixel step while Top is 1 or less.
                If Not (triangle49_4.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Negative Top takes this case as well. A piece at Top -3 steps to -2, -1, 0,
                    ' 1 and 2 over five events, and the sixth event can reach the free case.
                    formNewPos.Y = triangle49_4.Top + 1
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle49_4.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both the Handles clause and every member access name triangle49_5 directly, and sender is
    ''' never consulted. Copying this handler for another piece means renaming each of those
    ''' references.
    ''' </summary>
    Private Sub triangle49_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_5.MouseMoveEvent
        triangle49_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle49_5.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_5.Top + 1
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle49_5.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' In the left case X ignores the pointer. A piece at Left -2 reaches Left 2
                    ' after four events; after that the free case applies as long as Top is still
                    ' above 1.
                    formNewPos.X = triangle49_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle49_6. The one-pixel limit is the literal 1 written in both edge tests of
    ''' each handler, so changing the limit means editing all nineteen handlers.
    ''' </summary>
    Private Sub triangle49_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_6.MouseMoveEvent
        triangle49_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle49_6.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This case only ever raises Top by one. Dragging the pointer upward while the
                    ' piece is at the top edge cannot move it up through this case.
                    formNewPos.Y = triangle49_6.Top + 1
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle49_6.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle50_1. When the event reports no button, another button, or _mouseDown is
    ''' False, nothing changes except the z-order from BringToFront.
    ''' </summary>
    Private Sub triangle50_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_1.MouseMoveEvent
        triangle50_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle50_1.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_1.Top + 1
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos gets the raw pointer point even in the edge cases, so it can
                    ' differ from where the piece was placed. Example: pointer (40, 80) while the
                    ' piece is placed at (40, 1).
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle50_1.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle50_2, matching triangle49_3_MouseMoveEvent. The one-pixel nudges
    ''' build on its own Top or Left.
    ''' </summary>
    Private Sub triangle50_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_2.MouseMoveEvent
        ' The z-order change comes first on every event, so the piece under drag is raised again
        ' each time the pointer moves over it.
        triangle50_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle50_2.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_2.Top + 1
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle50_2.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left + 1 is computed from the value before the assignment. Each event
                    ' therefore adds exactly one pixel, however far the pointer moved since the
                    ' last event.
                    formNewPos.X = triangle50_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The cases are tested in a fixed order, top edge first. A piece at Top 0 and Left 0 takes the
    ''' top case, and only its Y steps while its X follows the pointer.
    ''' </summary>
    Private Sub triangle50_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_3.MouseMoveEvent
        triangle50_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle50_3.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_3.Top + 1
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle50_3.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle50_4. Handles binds it to the control's own MouseMoveEvent, and e is
    ''' that event's argument class rather than the standard Windows Forms MouseEventArgs.
    ''' </summary>
    Private Sub triangle50_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_4.MouseMoveEvent
        triangle50_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle50_4.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_4.Top + 1
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle50_4.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle50_5. Only the top and left edges are tested; nothing bounds the right
    ''' or bottom. If Panel1 is 300 pixels wide, a pointer at X 350 gives the piece Left 350.
    ''' </summary>
    Private Sub triangle50_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_5.MouseMoveEvent
        triangle50_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle50_5.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_5.Top + 1
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle50_5.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Each case calls PointToClient on its own, after BringToFront and the tests.
                    ' The point it reads is the pointer's position at that moment.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle50_6, identical in logic to the others. Its two edge cases read the
    ''' piece's own Top or Left, so they depend on where the piece was left by the previous event.
    ''' </summary>
    Private Sub triangle50_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_6.MouseMoveEvent
        triangle50_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle50_6.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_6.Top + 1
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle50_6.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The X written here is at most 2 whenever Left started at 1 or less. Left 1
                    ' becomes 2, and the next event's left test then fails.
                    formNewPos.X = triangle50_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' formNewPos is a form-level field that every handler reuses. Each case assigns both X and Y
    ''' before Location is set, so no coordinate carries over from an earlier event or from another
    ''' piece.
    ''' </summary>
    Private Sub triangle51_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_1.MouseMoveEvent
        triangle51_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle51_1.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_1.Top + 1
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle51_1.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle51_2. A pointer left of Panel1 yields a negative client X. The free case
    ''' then sets Left to that value, e.g. -15, and the next event takes the left case and steps it
    ''' to -14.
    ''' </summary>
    Private Sub triangle51_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_2.MouseMoveEvent
        triangle51_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle51_2.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Here the comparison is with the inclusive bound 1: Top exactly 2 fails the
                    ' test, so 2 is the lowest Top at which this case stops applying.
                    formNewPos.Y = triangle51_2.Top + 1
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle51_2.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle51_3. The free case does not subtract the grab offset. Grabbing the
    ''' piece 20 pixels right of its Left makes it jump 20 pixels on the first free event, so its
    ''' corner sits under the pointer.
    ''' </summary>
    Private Sub triangle51_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_3.MouseMoveEvent
        triangle51_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle51_3.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_3.Top + 1
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle51_3.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs once per free-move event while the button is held, so a fast
                    ' drag triggers many full repaints of the form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle51_4. A piece exactly at Top 2 and Left 2 fails both edge tests, because
    ''' each test needs a value of 1 or less, so it moves freely.
    ''' </summary>
    Private Sub triangle51_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_4.MouseMoveEvent
        triangle51_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle51_4.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_4.Top + 1
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle51_4.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle51_5. The edge cases and the free case differ only in which coordinate
    ''' follows the pointer and whether Refresh is called; all three record the same shared fields
    ''' afterward.
    ''' </summary>
    Private Sub triangle51_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_5.MouseMoveEvent
        triangle51_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle51_5.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_5.Top + 1
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle51_5.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The free case reads the pointer after both edge tests have failed. A piece
                    ' at Top 2 can be sent straight to Top 0 here, and the next event then takes
                    ' the top case.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle51_6. When both Top and Left are 1, the top case wins and gives (pointer
    ''' X, 2). If the pointer X is still 1 or less, the next event takes the left case and gives (2,
    ''' pointer Y).
    ''' </summary>
    Private Sub triangle51_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_6.MouseMoveEvent
        triangle51_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle51_6.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_6.Top + 1
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle51_6.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle49_3_MouseMoveEvent, for triangle52_1. In the free case the
    ''' pointer's position in Panel1 becomes the piece's Location as is.
    ''' </summary>
    Private Sub triangle52_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_1.MouseMoveEvent
        triangle52_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle52_1.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' As in the other top cases, Y is built from the piece's own Top rather than
                    ' from formPos or any other shared field, so moves of other pieces cannot
                    ' affect the step.
                    formNewPos.Y = triangle52_1.Top + 1
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle52_1.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The left test is reached only after the top test has failed, so Top is at
                    ' least 2 whenever this step runs.
                    formNewPos.X = triangle52_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle52_2. The three cases share the same closing pair of assignments to
    ''' formPos and MouseCurrentPos, so those fields always reflect the latest handled event of any
    ''' piece.
    ''' </summary>
    Private Sub triangle52_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_2.MouseMoveEvent
        triangle52_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle52_2.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: at Top 1 with the pointer at (30, 90), this gives (30, 2), and the
                    ' following event moves the piece freely to the pointer.
                    formNewPos.Y = triangle52_2.Top + 1
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle52_2.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle52_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle52_3, the last piece with this body. The Panel1 coordinates are computed
    ''' before Location is assigned, so the conversion reflects the pointer before the piece moves.
    ''' </summary>
    Private Sub triangle52_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_3.MouseMoveEvent
        triangle52_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If Not (triangle52_3.Top > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_3.Top + 1
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf Not (triangle52_3.Left > 1) Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Top 5 and Left 0 and the pointer at (60, 70), this gives (1, 70). The
                    ' next event gives (2, pointer Y), and the one after that can move freely.
                    formNewPos.X = triangle52_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint is the only place in the handler that calls Refresh. When a
                    ' piece lands in an edge case, that event does not call it.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
