' Moves picture controls around Panel1 by dragging, with one MouseMove handler per control,
' nineteen in all, each identical except for the control it moves. Every handler first raises its
' control in the z-order. Then, only while the form field _mouseDown is True and e.button equals
' 1, it reads the cursor, converts it to Panel1 client coordinates and chooses one of three
' placements. When the control's Top is at most 1 it steps down one pixel; when its Left is at
' most 1 it steps right one pixel; otherwise its top-left corner jumps to the cursor. All handlers
' write to the same form fields formNewPos, formPos and MouseCurrentPos, so these hold whatever
' the latest move of any control left there.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    Private Sub triangle1_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_6.MouseMoveEvent
        ' BringToFront runs before the button and _mouseDown checks, so just passing the cursor
        ' over this control raises it above its siblings, even with no button held.
        triangle1_6.BringToFront()
        ' The button value is compared for equality with 1, so any other value, such as 2 or 3,
        ' skips the drag entirely.
        If e.button = 1 Then
            ' _mouseDown is a form field, not part of e; while it is False nothing below runs,
            ' whatever the button value.
            If _mouseDown Then
                ' The top rule is tested first, so a control in the corner with Top 0 and Left 0
                ' takes this branch, and its X follows the cursor. The test also accepts a
                ' negative Top: from Top -3 the control needs five events (-2, -1, 0, 1, 2) to
                ' leave this branch.
                If triangle1_6.Top <= 1 Then
                    ' MousePosition, the cursor in screen coordinates, is read fresh on every event
                    ' rather than taken from e, and converted to Panel1's, those of Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X is the cursor's Panel1 X, so the control's left edge jumps to the cursor
                    ' rather than keeping the offset at which it was grabbed.
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the cursor here. It is this piece's Top plus one, so
                    ' each move event pushes the piece down one pixel. For example, with the
                    ' piece's Top at 0 and the cursor at (300, 90), the piece goes to (300,
                    ' 1), then (x, 2) on the next event, until its Top passes 1.
                    formNewPos.Y = triangle1_6.Top + 1
                    ' formNewPos is a form field shared by every handler; both X and Y are
                    ' assigned just before this, so no coordinate left by an earlier drag of
                    ' another control reaches this Location.
                    triangle1_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated in all three branches, so after each
                    ' event they hold the latest placement and cursor point in Panel1 coordinates.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle1_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top rule on the other axis. X is this piece's Left plus
                    ' one per event, and Y follows the cursor. From (0, 250) the piece steps to
                    ' (1, y), then (2, y), until its Left passes 1.
                    formNewPos.X = triangle1_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Neither edge branch calls Me.Refresh; only the free branch forces an
                    ' immediate repaint.
                    triangle1_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Setting Location to the cursor point, for example (140, 75), puts the
                    ' control's top-left corner exactly at that point inside Panel1.
                    triangle1_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and its child controls and repaints them at
                    ' once, after Location has already changed, on every free-move event.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle2_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_1.MouseMoveEvent
        ' As in every handler here, the control is raised on each move event before any check, so
        ' the control the cursor last passed over is drawn on top.
        triangle2_1.BringToFront()
        ' Only a value of exactly 1 passes this test.
        If e.button = 1 Then
            If _mouseDown Then
                ' From Top 1 the next position has Top 2, so the next event goes to the left test
                ' or the free branch.
                If triangle2_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' One-pixel downward step from this piece's own Top.
                    formNewPos.Y = triangle2_1.Top + 1
                    triangle2_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle2_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' One-pixel rightward step from this piece's own Left, while Y follows the cursor.
                    formNewPos.X = triangle2_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle2_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_2.MouseMoveEvent
        ' The handler names triangle2_2 directly rather than going through sender, so renaming the
        ' control means changing every reference and the Handles clause together; Handles requires
        ' a WithEvents field of that name.
        triangle2_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle2_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y steps down one pixel per event from the piece's own Top until its Top
                    ' passes 1.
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
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle2_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_3.MouseMoveEvent
        triangle2_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test reads the Top that the previous event set, so the downward step builds
                ' up across events and is never computed from the cursor.
                If triangle2_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Even in this branch X comes from the cursor, so dragging sideways along the
                    ' top edge still works while Y creeps down.
                    formNewPos.X = MouseNewPos.X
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
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle2_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_4.MouseMoveEvent
        triangle2_4.BringToFront()
        If e.button = 1 Then
            ' With _mouseDown False, moving over this control with button value 1 still raises it
            ' but leaves its position unchanged.
            If _mouseDown Then
                If triangle2_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle2_4.Top + 1
                    triangle2_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle2_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle2_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle2_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_5.MouseMoveEvent
        triangle2_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' For example, with Top 0, Left 50 and the cursor at Panel1 (90, 300), Location
                ' becomes (90, 1); the cursor's Y of 300 is ignored.
                If triangle2_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle2_5.Top + 1
                    triangle2_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle2_5.Left <= 1 Then
                    ' For example, with Top 40, Left 1 and the cursor at (5, 120), Location
                    ' becomes (2, 120); the cursor's X of 5 is ignored.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle2_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle2_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle2_6.MouseMoveEvent
        ' The z-order change repeats on every event of a drag, not only on the first.
        triangle2_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 still counts as the edge; only a Top of 2 or more lets the
                ' other tests run.
                If triangle2_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle2_6.Top + 1
                    triangle2_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle2_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle2_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle2_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle3_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_1.MouseMoveEvent
        ' The drag rules match those of triangle1_6; only the control differs.
        triangle3_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle3_1.Top <= 1 Then
                    ' PointToClient subtracts the screen position of Panel1's client origin. With
                    ' that origin at screen (400, 200) and the cursor at (520, 260), MouseNewPos
                    ' is (120, 60).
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
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle3_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_2.MouseMoveEvent
        triangle3_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle3_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle3_2.Top + 1
                    triangle3_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle3_2.Left <= 1 Then
                    ' The cursor is read before the X step, so both the Y used here and
                    ' MouseCurrentPos reflect the cursor at this event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle3_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_2.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos receives the cursor point, not the control's position, so
                    ' after a left-rule step its X generally differs from formPos.X.
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle3_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_3.MouseMoveEvent
        triangle3_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' When Top and Left are both at most 1, only the top rule runs in this event. Left
                ' is handled later only if the cursor's X still leaves it at 1 or less once Top
                ' passes 1.
                If triangle3_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle3_3.Top + 1
                    triangle3_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle3_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle3_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_3.Location = formNewPos
                    formPos = formNewPos
                    ' After the left step formPos equals the new Location, for example (2, y) when
                    ' Left was 1.
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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

    Private Sub triangle3_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_4.MouseMoveEvent
        triangle3_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle3_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is computed from Top before Location changes; reading triangle3_4.Top
                    ' after the assignment below returns the new value.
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
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh comes last, so the repaint already shows the new Location.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle3_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_5.MouseMoveEvent
        triangle3_5.BringToFront()
        ' A move with a button value of 0 skips the drag, but the control was still raised above.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle3_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle3_5.Top + 1
                    triangle3_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle3_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle3_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle3_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle3_6.MouseMoveEvent
        triangle3_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Under the top rule, moving the cursor above Panel1 does not lift the control; Y
                ' only grows, one pixel per event.
                If triangle3_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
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
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle3_6.Location = formNewPos
                    ' formPos holds the same point as the new Location because both were set from
                    ' formNewPos.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The drag rules are the same as for triangle1_6.
    ''' </summary>
    Private Sub triangle4_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_1.MouseMoveEvent
        triangle4_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' While Top is at most 1, every event adds exactly one pixel to Y, however far or
                ' fast the cursor moves.
                If triangle4_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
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
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle4_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_2.MouseMoveEvent
        triangle4_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Each handler sees only its own control's events, so the edge rules never look at
                ' other controls' positions, and controls can be placed over one another.
                If triangle4_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_2.Top + 1
                    triangle4_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle4_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle4_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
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

    Private Sub triangle4_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_3.MouseMoveEvent
        triangle4_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' With the cursor held at Panel1 (0, 0) and the control at the corner, the events
                ' give (0, 1), then (0, 2). The third event takes the left rule and gives (1, 0).
                ' The fourth takes the top rule again and gives (0, 1), so the control cycles
                ' through these positions.
                If triangle4_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_3.Top + 1
                    triangle4_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle4_3.Left <= 1 Then
                    ' Because the top rule runs first, this branch is reached only in an event
                    ' where Top is already above 1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle4_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle4_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_4.MouseMoveEvent
        triangle4_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top and Left are read from the control itself, not from formPos, so the edge
                ' tests follow the real position even after another handler has changed the shared
                ' fields.
                If triangle4_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_4.Top + 1
                    triangle4_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle4_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle4_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_4.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos and formPos end each free-move event equal, since the
                    ' control is placed exactly at the cursor.
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle4_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_5.MouseMoveEvent
        triangle4_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The top test uses less-or-equal, so Top values of 1, 0 and any negative value
                ' all get the one-pixel downward step.
                If triangle4_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_5.Top + 1
                    triangle4_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle4_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle4_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle4_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_6.MouseMoveEvent
        ' This is the last of the nineteen handlers and has the same rules as the others.
        triangle4_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle4_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle4_6.Top + 1
                    triangle4_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle4_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' From Left 0 the control reaches Left 2 after two events and then returns to
                    ' the free branch if Top is above 1.
                    formNewPos.X = triangle4_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' On déplace en abscisse et ordonnée
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint happens only when the control follows the cursor on both axes,
                    ' as in every other handler here.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
