' Lets the user drag triangle pieces around Panel1 with the mouse. Each piece's MouseMoveEvent
' handler first raises that piece to the top of the z-order. Then, only when e.button is 1 and the
' shared _mouseDown flag is True, it moves the piece's top-left corner to the cursor position
' converted into Panel1's client coordinates. A piece whose Top or Left is 1 or less is instead
' stepped one pixel inward on that axis, while the other axis keeps following the cursor. All
' handlers write the same fields (formNewPos, MouseNewPos, formPos and MouseCurrentPos), and none
' of them sets _mouseDown, so dragging depends on that flag already being True when the events
' arrive.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

#Region "Triangle4_6"

    ''' <summary>
    ''' Runs on every mouse move over triangle4_6. The piece's top-left corner is placed on the
    ''' cursor point itself, so the offset at which the piece was grabbed is not kept: a piece at
    ''' (100, 100) grabbed by the point (130, 120) jumps to Location (130, 120) on the first
    ''' qualifying event.
    ''' </summary>
    Private Sub triangle4_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_6.MouseMoveEvent

        ' This runs before the button and flag checks, so moving the cursor over the piece with no
        ' button held still raises it above the other pieces.
        triangle4_6.BringToFront()
        ' Only a button value of 1 moves the piece. With any other value Location stays as it is,
        ' though the z-order change above has already happened.
        If e.button = 1 Then
            ' Both conditions must hold: the event's own button value and the _mouseDown field,
            ' which no handler here changes.
            If _mouseDown = True Then
                ' The top test comes first, so when the piece is at both the top and left limits
                ' only this branch runs, and X keeps following the cursor. The piece's Top is
                ' compared with Panel1's top edge.
                If triangle4_6.Top <= 1 Then
                    ' Only the X of the converted cursor is used in this branch, yet the whole
                    ' point, Y included, is still stored in MouseCurrentPos below.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the cursor here; it grows by one from the piece's
                    ' own Top. For example, the piece at (120, 0) with the cursor at (50,
                    ' 0) gives a new location of (50, 1).
                    formNewPos.Y = triangle4_6.Top + 1
                    triangle4_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by every piece's handler, so after
                    ' any move they hold the values from whichever piece moved last, not
                    ' necessarily this one.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle4_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X does not follow the cursor here; it grows by one from the piece's
                    ' own Left. For example, the piece at (1, 80) with the cursor at (0, 90)
                    ' gives a new location of (2, 90).
                    formNewPos.X = triangle4_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' No Refresh follows an edge step, unlike the free-move branch, so the edge
                    ' branches rely on the Location change alone for redrawing.
                    triangle4_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MousePosition gives the cursor in screen coordinates; converted to Panel1's,
                    ' both values are copied into the piece's Location unchanged.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and its children and repaints them at once,
                    ' which redraws the area the piece just left. It runs only after a free move.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle5_1"

    ''' <summary>
    ''' Makes the same three-way choice as the other pieces: top limit first, then left limit,
    ''' otherwise free following of the cursor.
    ''' </summary>
    Private Sub triangle5_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_1.MouseMoveEvent

        triangle5_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' This tests the piece's current Top, so a piece dragged above the panel by a free
                ' move (say Top = -4) is stepped down by one per event, to -3, -2 and so on, until
                ' Top passes 1, wherever the cursor is vertically.
                If triangle5_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_1.Top + 1
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Left = 0 this gives 1, which still meets the left test, so the next
                    ' event steps the piece to 2. Only then can the free branch take over again,
                    ' provided Top is above 1.
                    formNewPos.X = triangle5_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As with every piece, the repaint happens only on a free move.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle5_2"

    ''' <summary>
    ''' Drag handler for triangle5_2, with the same rules as triangle4_6. An edge step continues
    ''' from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle5_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_2.MouseMoveEvent

        ' The z-order is raised on every call, so the last piece the cursor passed over, pressed
        ' or not, is drawn above the rest.
        triangle5_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Both edge tests compare with 1 rather than 0, so a piece resting exactly at Top
                ' = 1 is already treated as being at the edge and is pushed to 2.
                If triangle5_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' formNewPos is a shared field, but each branch assigns both X and Y before
                    ' using it, so no coordinate carries over from another piece's earlier move.
                    formNewPos.Y = triangle5_2.Top + 1
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the whole form after the free move; the edge branches above skip
                    ' this call.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle5_3"

    Private Sub triangle5_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_3.MouseMoveEvent

        triangle5_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece at both limits, for example (0, 0), takes only this branch and goes to
                ' (cursor X, 1). The left branch gets a turn only once Top exceeds 1.
                If triangle5_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_3.Top + 1
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Here the cursor's X is read but ignored; only Left + 1 is used for the new
                    ' X.
                    formNewPos.X = triangle5_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' PointToClient turns screen coordinates into Panel1's client coordinates. The
                    ' result matches the piece's Location only when the piece sits in a container
                    ' that uses those same coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle5_4"

    ''' <summary>
    ''' Moves triangle5_4 under the same rules; the code differs from the other handlers only in the
    ''' piece it names.
    ''' </summary>
    Private Sub triangle5_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_4.MouseMoveEvent

        triangle5_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Edge example for this piece: at Top = 1 with the cursor at (200, -10) in panel
                ' coordinates, the new location is (200, 2), not (200, -10).
                If triangle5_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_4.Top + 1
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_4.Left + 1
                    ' Y still follows the cursor at the left limit, so the piece can slide freely
                    ' up and down the left side while its X creeps inward one pixel per event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Called after formPos and MouseCurrentPos are updated, so both fields already
                    ' hold the new values when the repaint happens.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle5_5"

    Private Sub triangle5_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_5.MouseMoveEvent

        triangle5_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The edge tests read Top and Left before this event moves the piece, so the
                ' choice reflects where the previous event left it, not where the cursor is now.
                If triangle5_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle5_5.Top + 1
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_5.Left + 1
                    ' Y follows the cursor freely here, so a piece at the left limit can still be
                    ' pulled above the top. The top branch then handles it on the next event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints; the two edge branches end without a Refresh.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle5_6"

    ''' <summary>
    ''' Handles wires this method to the piece's event through its WithEvents declaration, so no
    ''' AddHandler call is needed for it.
    ''' </summary>
    Private Sub triangle5_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_6.MouseMoveEvent

        triangle5_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle5_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Worked case: Top = 0 and cursor at (75, 40) give (75, 1). The next event,
                    ' with Top now 1, gives (cursor X, 2), after which Y follows the cursor again.
                    formNewPos.Y = triangle5_6.Top + 1
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle5_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle5_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos keeps the real cursor point even though the piece's X was
                    ' not taken from it.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form after the piece has moved to the cursor point.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle6_1"

    ''' <summary>
    ''' Drag handler for triangle6_1, with the same rules as triangle4_6. An edge step continues
    ''' from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle6_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_1.MouseMoveEvent

        triangle6_1.BringToFront()
        If e.button = 1 Then
            ' With the flag False the handler ends after BringToFront, so Location, formPos and
            ' MouseCurrentPos keep the values from the last move that passed both checks.
            If _mouseDown = True Then
                If triangle6_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_1.Top + 1
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' At Left = -3 (after a free move past the left side) this gives -2, and the
                    ' piece keeps stepping right by one per event until Left reaches 2.
                    formNewPos.X = triangle6_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Free-move repaint, the same as for the other pieces.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle6_2"

    ''' <summary>
    ''' Drags triangle6_2 and follows the same top-first, then left, then free order.
    ''' </summary>
    Private Sub triangle6_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_2.MouseMoveEvent

        triangle6_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Corner example: at (-2, -2) the top branch wins and gives (cursor X, -1). The
                ' left test is not evaluated until Top is above 1.
                If triangle6_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_2.Top + 1
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle6_2.Left + 1
                    ' Both coordinates come from different sources in this branch: X from the
                    ' piece, Y from the cursor.
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint for the free branch only.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle6_3"

    ''' <summary>
    ''' The handler reads the cursor through MousePosition rather than the event's own arguments, so
    ''' the result does not depend on coordinates relative to the piece.
    ''' </summary>
    Private Sub triangle6_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_3.MouseMoveEvent

        triangle6_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Because X keeps following the cursor at the top limit, a piece can be dragged
                ' sideways along the top edge while its Top rises one step per event.
                If triangle6_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_3.Top + 1
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The cursor's X is ignored here even when it is far inside the panel; for
                    ' example, a piece at Left = 1 with the cursor X at 300 still goes to X = 2.
                    formNewPos.X = triangle6_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints after the free move, with the new position already written to the
                    ' shared fields.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle6_4"

    ''' <summary>
    ''' Moves triangle6_4 on mouse moves while the drag conditions hold.
    ''' </summary>
    Private Sub triangle6_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_4.MouseMoveEvent

        triangle6_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The top test always runs first, so when Top and Left are both 1 or less, only
                ' the vertical correction is applied on this event.
                If triangle6_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_4.Top + 1
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' After an edge step the piece is not yet under the cursor horizontally; it
                    ' catches up on the first event that reaches the free branch.
                    formNewPos.X = triangle6_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free branch calls Refresh.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle6_5"

    ''' <summary>
    ''' Same drag rules as the other pieces, applied to triangle6_5.
    ''' </summary>
    Private Sub triangle6_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_5.MouseMoveEvent

        triangle6_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: Top = 1 and Left = 50 with the cursor at (60, 0) give (60, 2). On the
                ' next event Top is 2, so the free branch sets Y back to the cursor's 0.
                If triangle6_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle6_5.Top + 1
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle6_5.Left + 1
                    ' The cursor's Y is kept in this branch; only the horizontal position is held
                    ' back at the edge.
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form after this piece moves freely.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle6_6"

    ''' <summary>
    ''' Drag handler for triangle6_6, with the same rules as triangle4_6. An edge step continues
    ''' from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle6_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_6.MouseMoveEvent

        triangle6_6.BringToFront()
        If e.button = 1 Then
            ' The drag is driven entirely by the shared _mouseDown flag and the event's button
            ' value. No per-piece flag exists, so whichever piece raises move events while both
            ' hold is the one that moves.
            If _mouseDown = True Then
                If triangle6_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 is computed from the current position, so the step does not depend
                    ' on the cursor's vertical position at all.
                    formNewPos.Y = triangle6_6.Top + 1
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle6_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Worked case: Left = 1 and cursor at (-20, 70) give (2, 70).
                    formNewPos.X = triangle6_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint after the free move.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle7_1"

    ''' <summary>
    ''' Moves triangle7_1 and follows the same edge rules as the other handlers.
    ''' </summary>
    Private Sub triangle7_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_1.MouseMoveEvent

        triangle7_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The limit is the value 1 in Panel1's coordinates. No right or bottom limit is
                ' tested, so a piece can be dragged past those sides freely.
                If triangle7_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_1.Top + 1
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left values of 1 or less are raised by exactly one per move event, however
                    ' far past the edge the piece is.
                    formNewPos.X = triangle7_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint after following the cursor.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle7_2"

    ''' <summary>
    ''' The same drag handler body, applied to triangle7_2.
    ''' </summary>
    Private Sub triangle7_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_2.MouseMoveEvent

        triangle7_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' When the piece is at the top limit, the cursor's Y is ignored for this event,
                ' even if the cursor is well inside the panel.
                If triangle7_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_2.Top + 1
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step is inward only: it never moves the piece further left than it
                    ' already is.
                    formNewPos.X = triangle7_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form so the previous position is cleared after a free move.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle7_3"

    ''' <summary>
    ''' Moves triangle7_3 by the shared drag rules.
    ''' </summary>
    Private Sub triangle7_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_3.MouseMoveEvent

        triangle7_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: a piece at (40, -1) with the cursor at (90, 30) goes to (90, 0), then
                ' to (cursor X, 1), then to (cursor X, 2), after which Y follows the cursor.
                If triangle7_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_3.Top + 1
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X comes from the piece's own Left, so repeated events walk it right one
                    ' pixel at a time.
                    formNewPos.X = triangle7_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint after the free move.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle7_4"

    ''' <summary>
    ''' Handles triangle7_4's move events.
    ''' </summary>
    Private Sub triangle7_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_4.MouseMoveEvent

        triangle7_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top is checked before Left, so a piece at (0, 0) first has its Top corrected
                ' over two events before any Left correction starts.
                If triangle7_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_4.Top + 1
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle7_4.Left + 1
                    ' Only X is held back; Y is copied from the converted cursor point.
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Called only here, after the free move.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle7_5"

    ''' <summary>
    ''' Drag handler for triangle7_5, with the same rules as triangle4_6. An edge step continues
    ''' from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle7_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_5.MouseMoveEvent

        triangle7_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example for this piece: Top = -1 and cursor at (10, 10) give (10, 0); Top is
                ' still 1 or less, so the next event gives (cursor X, 1).
                If triangle7_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_5.Top + 1
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left = 0, Top = 30 and cursor at (5, 45) give (1, 45).
                    formNewPos.X = triangle7_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints after the piece follows the cursor.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Triangle7_6"

    ''' <summary>
    ''' Moves triangle7_6 on mouse moves while the left button value and _mouseDown both hold.
    ''' </summary>
    Private Sub triangle7_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_6.MouseMoveEvent

        triangle7_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Both edge branches leave one axis under the cursor's control; only this test
                ' decides which axis is held back.
                If triangle7_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle7_6.Top + 1
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle7_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' At the left limit this piece steps right by one per event; its Y still comes
                    ' from the cursor.
                    formNewPos.X = triangle7_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaint after the free move, the last step of this handler.
                    Refresh()
                End If
            End If
        End If

    End Sub

#End Region

End Class
