' Lets the user drag nineteen AxTransPicture triangle pieces, triangle46_1 through triangle49_1,
' with the mouse. Each piece has its own MouseMoveEvent handler, and all of them share one
' pattern. The handler raises the piece to the front, then acts only while the event's button code
' is 1 and _mouseDown is True. It then converts the screen pointer into Panel1 coordinates and
' moves the piece's top-left corner there. A piece whose Top or Left is already 1 or less is
' instead stepped one pixel from that edge on that axis, while the other axis follows the pointer.
' Every handler writes the same form fields, formNewPos, formPos and MouseCurrentPos, so they
' always hold the values of whichever piece moved last.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fires when the pointer moves over triangle46_1. If the button test or the _mouseDown test
    ''' fails, the z-order change is the only effect, and Location and the three shared position
    ''' fields keep their values.
    ''' </summary>
    Private Sub triangle46_1_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle46_1.MouseMoveEvent
        ' This runs before any test, so just hovering over the piece with no button held still
        ' raises it above its sibling controls.
        triangle46_1.BringToFront()
        ' e.button is compared with the number 1. Any other value skips all movement for this
        ' event, whatever _mouseDown holds.
        If e.button = 1 Then 'left click only 
            ' These handlers only read _mouseDown and never write it. If the button code is 1 but
            ' the flag is False, the piece does not follow the pointer.
            If _mouseDown = True Then
                ' The top test comes first, so a piece at both the top and the left limit gets
                ' only the vertical nudge, and its X keeps following the pointer. The limit is
                ' Panel1's top edge plus one pixel.
                If triangle46_1.Top <= 1 Then
                    ' The pointer is still converted here because X keeps tracking it; only Y is
                    ' replaced.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is the piece's own Top plus 1, not the pointer's Y. If the piece
                    ' is at Top 0, it goes to 1, and each further move event
                    ' while at the limit adds one more pixel.
                    formNewPos.Y = triangle46_1.Top + 1
                    ' formNewPos is a single field that every handler in this file uses. Both its
                    ' X and Y are written in this branch before the assignment, so nothing left by
                    ' another piece's move reaches this Location.
                    triangle46_1.Location = formNewPos
                    ' formPos keeps the corner just placed and MouseCurrentPos keeps the pointer
                    ' sample it came from. The same pair is written in all three branches of every
                    ' handler.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_1.Left <= 1 Then
                    ' This branch is reached only when Top is above 1, so a piece touching both
                    ' limits never takes it.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This mirrors the top case. X steps one pixel from the piece's own Left, for
                    ' example 1 becomes 2, while Y follows the pointer.
                    formNewPos.X = triangle46_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Trace with the pointer held at Panel1 X 0 and Top above 1: a piece at Left 0
                    ' goes to 1, then to 2. At 2 the next event falls to the free branch, which
                    ' puts Left back to 0, so it cycles 0, 1, 2 while the pointer stays there.
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Control.MousePosition is converted from screen to Panel1 coordinates and used
                    ' as the piece's Location. The piece's top-left corner, not the point that was
                    ' grabbed, goes to those numbers.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Worked example: Panel1's client origin is at screen point (200, 100) and the
                    ' pointer is at (450, 260). MouseNewPos is then (250, 160), and the piece's
                    ' corner lands at (250, 160).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' No clamp is applied here. A pointer left of or above Panel1 gives negative
                    ' numbers, and the piece is placed there. The limit branches then step it back
                    ' one pixel per event, so a Top of -20 becomes -19.
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the whole form; the two limit branches change
                    ' Location without calling Refresh.
                    Me.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drags triangle46_2 under the same rules as triangle46_1. It uses the same shared position
    ''' fields; its edge nudges continue from its own Top or Left.
    ''' </summary>
    Private Sub triangle46_2_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle46_2.MouseMoveEvent
        ' As in every handler, the raise happens whether or not a drag is under way.
        triangle46_2.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' The test uses the piece's Top as the previous event left it, not the pointer's
                ' Y, so the branch choice lags the pointer by one event.
                If triangle46_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Trace with the pointer held at Panel1 Y 0: the free branch sets Top to 0.
                    ' This line then gives 1, then 2, and at 2 the free branch returns the piece
                    ' to 0, so it cycles for as long as the pointer stays there.
                    formNewPos.Y = triangle46_2.Top + 1
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle46_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Control.MousePosition is read when the handler runs, so the piece goes where
                    ' the pointer is now, not to any coordinates carried in e.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its child controls right away, once for each
                    ' qualifying move that lands in this branch.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle46_3. The branch is picked first from its current Top, then from its current
    ''' Left. Only when both are above 1 does the piece follow the pointer on both axes.
    ''' </summary>
    Private Sub triangle46_3_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle46_3.MouseMoveEvent
        triangle46_3.BringToFront()
        ' The button code comes from the event arguments, but the position used below comes from
        ' Control.MousePosition.
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                If triangle46_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 1 gives 2, and Top -3 gives -2. A piece far past the limit therefore
                    ' takes several move events to climb back, one pixel each.
                    formNewPos.Y = triangle46_3.Top + 1
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left 1 gives 2, which takes the piece out of this branch on the next event
                    ' if its Top is above 1.
                    formNewPos.X = triangle46_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X and Y come from the same PointToClient result, so the two axes describe
                    ' one pointer sample.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle46_4 with the shared drag rule. X and Y are taken from the pointer, except on
    ''' the axis whose limit the piece has reached.
    ''' </summary>
    Private Sub triangle46_4_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle46_4.MouseMoveEvent
        triangle46_4.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' The test uses <= rather than =, so negative Top values, left by a pointer above
                ' Panel1, are caught as well.
                If triangle46_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_4.Top + 1
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X is built from Left and Y from the pointer. Both fields of formNewPos are
                    ' set here, so the shared point keeps nothing from earlier events.
                    formNewPos.X = triangle46_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint comes after Location and both shared fields are updated, so the
                    ' redrawn form shows the piece at its new corner.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle46_5 while the left button code and _mouseDown both hold. Like every handler
    ''' here, it writes the shared position fields in all three branches.
    ''' </summary>
    Private Sub triangle46_5_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle46_5.MouseMoveEvent
        triangle46_5.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' The top branch wins whenever Top is 1 or less, even if Left is also at or past
                ' its limit.
                If triangle46_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_5.Top + 1
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Y on the next line still tracks the pointer, so dragging up or down along
                    ' the left limit works while X creeps right one pixel per event.
                    formNewPos.X = triangle46_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' A Location change moves the control inside its parent; a pointer beyond
                    ' Panel1's right or bottom edge places the piece there too, since neither edge
                    ' is tested.
                    triangle46_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is skipped at the limits, so the rest of the form is repainted only
                    ' on free moves.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle46_6 with the same rules as triangle46_1. At the top limit its Y comes from
    ''' its own Top plus 1.
    ''' </summary>
    Private Sub triangle46_6_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle46_6.MouseMoveEvent
        triangle46_6.BringToFront()
        If e.button = 1 Then 'left click only 
            ' Nothing moves unless this flag is True, even with button code 1.
            If _mouseDown = True Then
                If triangle46_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is relative to the piece's own position, so the pointer's Y plays
                    ' no part while this branch is taken.
                    formNewPos.Y = triangle46_6.Top + 1
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle46_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Example: a pointer at Panel1 point (40, 75) puts triangle46_6's corner at
                    ' (40, 75).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle47_1 exactly as triangle46_1 does. Its top-left corner is placed at the
    ''' pointer's Panel1 coordinates.
    ''' </summary>
    Private Sub triangle47_1_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle47_1.MouseMoveEvent
        ' The piece is raised on every move event it receives, including those after _mouseDown
        ' turns False.
        triangle47_1.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' The piece's Top decides this branch, so the pointer can sit well above Panel1
                ' while the piece only steps one pixel per event.
                If triangle47_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_1.Top + 1
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: Left 0 becomes 1 and the next event makes it 2. If Top is above 1,
                    ' the event after that leaves this branch.
                    formNewPos.X = triangle47_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh here covers the whole form, not only triangle47_1's old and new
                    ' areas.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle47_2 with the three-way drag rule. It keeps no state of its own; every
    ''' position it writes goes to the form's shared fields.
    ''' </summary>
    Private Sub triangle47_2_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle47_2.MouseMoveEvent
        triangle47_2.BringToFront()
        If e.button = 1 Then 'left click only 
            ' If _mouseDown is False, this event changes nothing but the z-order set above.
            If _mouseDown = True Then
                If triangle47_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For a piece at Top 1, the new corner is (pointer X, 2).
                    formNewPos.Y = triangle47_2.Top + 1
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' For a piece at Left 1 with the pointer at Panel1 Y 90, the new corner is (2,
                    ' 90).
                    formNewPos.X = triangle47_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Location is set to the pointer itself, so a piece grabbed away from its
                    ' corner jumps on the first free move until its corner sits under the pointer.
                    triangle47_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle47_3 on drag. The vertical limit takes priority over the horizontal one, and
    ''' only a free move repaints the form.
    ''' </summary>
    Private Sub triangle47_3_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle47_3.MouseMoveEvent
        triangle47_3.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' Top can reach 1 or less only through a free move to a pointer Y at or above 1,
                ' or from its starting position.
                If triangle47_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_3.Top + 1
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Only X is adjusted, so a piece stuck at the left limit still slides
                    ' vertically with the pointer.
                    formNewPos.X = triangle47_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This call follows the field updates, so the repaint sees the final Location.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle47_4 with the same rules as triangle46_1. The left limit moves X one pixel
    ''' from its own Left while Y follows the pointer.
    ''' </summary>
    Private Sub triangle47_4_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle47_4.MouseMoveEvent
        triangle47_4.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' Both limit tests read the same piece, so the pieces never affect one another's
                ' branch choice; only the shared fields overlap.
                If triangle47_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_4.Top + 1
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The step is one pixel per event no matter how far the pointer is to the
                    ' left.
                    formNewPos.X = triangle47_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' A free move repaints at once, while a limit step waits for normal painting.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle47_5 during a left-button drag. Its limit steps and its free placement follow
    ''' the same arithmetic as every other piece in this file.
    ''' </summary>
    Private Sub triangle47_5_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle47_5.MouseMoveEvent
        triangle47_5.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' Top is read from the control itself, so a position set elsewhere on the form is
                ' honoured on the next move.
                If triangle47_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle47_5.Top + 1
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: Left -5 becomes -4, and the piece stays in this branch until Left
                    ' passes 1.
                    formNewPos.X = triangle47_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The shared formNewPos is assigned to Location only after both of its
                    ' coordinates are filled.
                    triangle47_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle47_6. Only events whose button code is 1 can change its position; _mouseDown
    ''' then gates every branch.
    ''' </summary>
    Private Sub triangle47_6_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle47_6.MouseMoveEvent
        triangle47_6.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                If triangle47_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 0 gives 1, which is still at the limit, so the next event gives 2 before
                    ' the pointer's Y is used again.
                    formNewPos.Y = triangle47_6.Top + 1
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle47_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left comes from the piece itself, so the nudge is the same whether the
                    ' pointer is at Panel1 X 0 or far past the left edge.
                    formNewPos.X = triangle47_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle47_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is called only after a free move.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle48_1 as triangle46_1 does. Its limit tests compare its Top and Left with
    ''' Panel1's top and left edges plus one pixel.
    ''' </summary>
    Private Sub triangle48_1_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle48_1.MouseMoveEvent
        ' This is called for every move event on triangle48_1, so its front position is refreshed
        ' continually while the pointer crosses it.
        triangle48_1.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                If triangle48_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With the pointer at Panel1 (60, -10) and Top 1, the piece goes to (60, 2)
                    ' instead of following the pointer's Y.
                    formNewPos.Y = triangle48_1.Top + 1
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' With the pointer at Panel1 (-10, 60) and Left 1, the piece goes to (2, 60).
                    formNewPos.X = triangle48_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With the pointer at Panel1 (60, 60) and both limits clear, the piece goes to
                    ' (60, 60).
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle48_2 while the drag flag is set. Each event leaves formPos equal to the
    ''' Location it placed.
    ''' </summary>
    Private Sub triangle48_2_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle48_2.MouseMoveEvent
        triangle48_2.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' The branch choice depends only on this piece's Top and Left.
                If triangle48_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_2.Top + 1
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle48_2.Left + 1
                    ' The pointer's converted Y is used unchanged, so a pointer above Panel1 here
                    ' gives a negative Y. The top branch then takes over on the next event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints after a free move only.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle48_3 by the shared rule. Its limit branches never call Refresh.
    ''' </summary>
    Private Sub triangle48_3_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle48_3.MouseMoveEvent
        triangle48_3.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                If triangle48_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step per event bounds how fast a piece past the top edge can
                    ' return.
                    formNewPos.Y = triangle48_3.Top + 1
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The X nudge is measured from Left before this event, not from formPos.
                    formNewPos.X = triangle48_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' No offset is subtracted, so MouseNewPos becomes the corner exactly.
                    triangle48_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle48_4. The top limit is checked before the left limit, and a free move places
    ''' the corner at the pointer and repaints the form.
    ''' </summary>
    Private Sub triangle48_4_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle48_4.MouseMoveEvent
        triangle48_4.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                If triangle48_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -1 gives 0, and the next event gives 1, with X following the
                    ' pointer on both.
                    formNewPos.Y = triangle48_4.Top + 1
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The new X depends only on Left, so it increases by one per event while Left
                    ' stays at or below 1.
                    formNewPos.X = triangle48_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The pointer point replaces the whole Location, so both axes move together.
                    triangle48_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle48_5 during a left-button drag. Like every handler here, it overwrites the
    ''' shared fields that the other pieces also write.
    ''' </summary>
    Private Sub triangle48_5_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle48_5.MouseMoveEvent
        triangle48_5.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' This test is on the piece's current Top, so a piece placed at Top 1 by the
                ' previous free move takes this branch next.
                If triangle48_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle48_5.Top + 1
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left 0 gives 1, then 2 on the next event, after which the free branch uses
                    ' the pointer's X again.
                    formNewPos.X = triangle48_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form once for this move.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle48_6 with the same rules as triangle46_1. Its edge nudges start from its
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle48_6_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle48_6.MouseMoveEvent
        ' The raise comes first, so a piece that starts a drag underneath another is drawn on top
        ' as soon as it receives a move event.
        triangle48_6.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                If triangle48_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Only Y is tied to the piece here; X on the line above tracks the pointer.
                    formNewPos.Y = triangle48_6.Top + 1
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle48_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The pointer's X is ignored while this branch runs.
                    formNewPos.X = triangle48_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle48_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form after a free move.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves triangle49_1 by the same rule as the other eighteen pieces. It reads its own Top and
    ''' Left, writes formNewPos, formPos and MouseCurrentPos, and repaints only after a free move.
    ''' </summary>
    Private Sub triangle49_1_MouseMoveEvent(sender As Object, e As __TransPictureCtl_MouseMoveEvent) Handles triangle49_1.MouseMoveEvent
        triangle49_1.BringToFront()
        If e.button = 1 Then 'left click only 
            If _mouseDown = True Then
                ' A piece at both limits takes this branch, so its Left is then set from the
                ' pointer's X.
                If triangle49_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_1.Top + 1
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle49_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Example: Left 1 with the pointer at Panel1 Y 30 gives a corner of (2, 30).
                    formNewPos.X = triangle49_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' This sets triangle49_1 at the pointer's Panel1 point, for example (120, 45)
                    ' for a pointer converted to (120, 45).
                    triangle49_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the last field update in this branch.
                    Me.Refresh()
                End If
            End If

        End If
    End Sub

End Class
