' Drags triangle tiles around inside Panel1 with the mouse, and every handler below applies the
' same logic to its own tile. On each move event the tile is raised above its siblings. When
' button value 1 is held and the form-level _mouseDown flag is True, the tile's top-left corner is
' set to the pointer position converted into Panel1 coordinates. A tile whose Top or Left is at
' most 1 is instead nudged one pixel away from that edge on that axis, while its other axis
' follows the pointer, and the top edge is tested first. All handlers share formNewPos,
' MouseNewPos, formPos and MouseCurrentPos, and each writes both coordinates of formNewPos before
' using it, so no value carries over from another tile.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'coordonnées de la position de la souris au moment où on l'a bougée
    'coordonnées de la nouvelle position de la souris après qu'on l'ait bougée
    'coordonnées de la position de la fenêtres
    'coordonnées de la nouvelle position de la fenêtre

    'etat de la souris

    Private Sub triangle33_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_4.MouseMoveEvent
        ' BringToFront runs before any button test, so merely passing the pointer over this tile
        ' with no button held still lifts it above its siblings.
        triangle33_4.BringToFront()

        ' Only button value 1 leads to a move; any other value, including a combination of
        ' buttons, leaves the tile where it is.
        If e.button = 1 Then
            ' _mouseDown is a form field that this handler reads but never sets, so the button
            ' value and this flag must both agree before the tile moves.
            If _mouseDown Then
                ' The one-pixel margin means a Top equal to 1 still counts as touching
                ' the top edge.
                If triangle33_4.Top <= 1 Then

                    ' MousePosition gives the pointer in screen coordinates, converted here to Panel1's;
                    ' it is read fresh rather than taken from e.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' X keeps tracking the pointer while the tile is held off the top edge, so
                    ' horizontal dragging still works there.
                    formNewPos.X = MouseNewPos.X
                    ' Y grows by one from the tile's own Top, not from the
                    ' pointer, so each move event at the edge pushes the tile one pixel down. For
                    ' example, at Top 0 the tile goes to 1.
                    formNewPos.Y = triangle33_4.Top + 1
                    triangle33_4.Location = formNewPos
                    ' formPos and MouseCurrentPos receive the location just applied and the
                    ' pointer just read, so after every move they describe the latest step.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_4.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' This mirrors the top-edge branch: X is pushed one pixel right from the tile's
                    ' own Left, for example from 1 to 2, while Y follows the pointer.
                    formNewPos.X = triangle33_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Away from both edges, the tile's top-left corner lands exactly on the
                    ' pointer, with no offset for where the tile was grabbed. A pointer at (120,
                    ' 45) in Panel1 coordinates gives a Location of (120, 45).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this free-movement branch repaints the form; the two edge branches rely
                    ' on the Location change alone.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rules to triangle33_5. A change to the one-pixel margin or to the step
    ''' size has to be repeated in every handler of this class to keep the tiles consistent.
    ''' </summary>
    Private Sub triangle33_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_5.MouseMoveEvent
        triangle33_5.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' Top is tested before Left, so a tile in the top-left corner, say at (0, 0),
                ' takes only this branch. It moves to Y 1 while X jumps to the pointer's X.
                If triangle33_5.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    ' The new Y comes from the tile and not from the pointer, so however far the
                    ' pointer moves down, the tile advances only one pixel in this event.
                    formNewPos.Y = triangle33_5.Top + 1
                    triangle33_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_5.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' With Left 0 and Top 30, for example, the tile moves to X 1, and Y becomes
                    ' the pointer's Y from the same read.
                    formNewPos.X = triangle33_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Both coordinates come from the single PointToClient result above, so X and Y
                    ' describe the pointer at the same instant.
                    triangle33_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives triangle33_6 the same three-way choice: top edge first, then left edge, then free
    ''' placement at the pointer.
    ''' </summary>
    Private Sub triangle33_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_6.MouseMoveEvent
        triangle33_6.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' A negative Top also passes this test. For example, -5 after the tile was dragged
                ' above the panel climbs back only one pixel per event, to -4 and then -3.
                If triangle33_6.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_6.Top + 1
                    triangle33_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle33_6.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle33_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle33_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Control.Refresh invalidates the form and its children and redraws them at
                    ' once, so each free-movement event forces an immediate repaint instead of
                    ' waiting for queued paint messages.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic for triangle34_1; only the control named in the Handles clause and inside
    ''' the body differs from the neighbouring handlers.
    ''' </summary>
    Private Sub triangle34_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_1.MouseMoveEvent
        triangle34_1.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' Once Top reaches 2 this test fails and the next event falls through to the later
                ' branches. Starting from Top 0, two events are needed (0 to 1, then 1 to 2)
                ' before the pointer takes over Y.
                If triangle34_1.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_1.Top + 1
                    triangle34_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_1.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle34_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle34_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_2.MouseMoveEvent
        triangle34_2.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_2.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_2.Top + 1
                    triangle34_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_2.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' The Left branch is reached only when Top is above 1. At Top 50 and Left 1
                    ' the tile goes to X 2, and Y equals the pointer's Y.
                    formNewPos.X = triangle34_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle34_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_3.MouseMoveEvent
        triangle34_3.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_3.Top <= 1 Then

                    ' MousePosition is the static Control property giving screen coordinates at
                    ' the moment of the call, so the point used can differ slightly from the one
                    ' that raised the event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_3.Top + 1
                    triangle34_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_3.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle34_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle34_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_4.MouseMoveEvent
        triangle34_4.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_4.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_4.Top + 1
                    ' formNewPos is a form-level field reused by every handler. Its X and Y were
                    ' both written just above, so nothing from an earlier move of another tile
                    ' reaches this Location.
                    triangle34_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_4.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle34_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle34_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_5.MouseMoveEvent
        triangle34_5.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle34_5.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_5.Top + 1
                    triangle34_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_5.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle34_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Free movement puts no bound on the pointer's coordinates, so dragging past
                    ' Panel1's left or top side stores negative values in Location. The edge
                    ' branches then walk those values back one pixel per event.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle34_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_6.MouseMoveEvent
        triangle34_6.BringToFront()


        If e.button = 1 Then
            ' If the button is held but _mouseDown is False, the tile has already been raised by
            ' BringToFront but does not move.
            If _mouseDown Then
                If triangle34_6.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_6.Top + 1
                    triangle34_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle34_6.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle34_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle34_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps for triangle35_1. Because BringToFront runs on every event, the tile being
    ''' dragged stays on top even as it passes over other tiles.
    ''' </summary>
    Private Sub triangle35_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_1.MouseMoveEvent
        triangle35_1.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle35_1.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_1.Top + 1
                    triangle35_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_1.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' With Top above 1, a Left of -3 becomes -2 here. The tile then needs four
                    ' more edge events (-2 to -1, -1 to 0, 0 to 1, 1 to 2) before Left exceeds 1
                    ' and free movement resumes.
                    formNewPos.X = triangle35_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle35_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_2.MouseMoveEvent
        triangle35_2.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' With Top at exactly 1 this branch still fires and the tile goes to 2; only at
                ' Top 2 or more does the Left test get a chance.
                If triangle35_2.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_2.Top + 1
                    triangle35_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_2.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle35_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle35_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_3.MouseMoveEvent
        triangle35_3.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' MouseNewPos is read again inside whichever branch runs, so its value from a
                ' previous event never reaches this tile's Location.
                If triangle35_3.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_3.Top + 1
                    triangle35_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_3.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle35_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Setting the whole Location at once moves the tile in a single step rather
                    ' than through separate Left and Top changes.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle35_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_4.MouseMoveEvent
        triangle35_4.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle35_4.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_4.Top + 1
                    triangle35_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_4.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' The step is always +1 regardless of how far the pointer has moved left, so
                    ' pulling hard against the left side cannot push X below its current value.
                    formNewPos.X = triangle35_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the Location change and the updates to the shared
                    ' fields, so the redraw shows the tile at its new place.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle35_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_5.MouseMoveEvent
        triangle35_5.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle35_5.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_5.Top + 1
                    triangle35_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_5.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle35_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Fast drags produce many move events, and each free-movement event triggers a
                    ' full synchronous repaint of the form.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle35_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_6.MouseMoveEvent
        triangle35_6.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' A tile at (-2, -2) takes this branch because Top is checked first. It moves to Y
                ' -1 while X snaps to the pointer, even though Left is also past the edge.
                If triangle35_6.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_6.Top + 1
                    triangle35_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle35_6.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle35_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle35_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle36_1 with the same edge nudging and pointer following as the handlers above.
    ''' </summary>
    Private Sub triangle36_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_1.MouseMoveEvent
        triangle36_1.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' The margin is inclusive, so Top values of 1, 0 or anything negative all count as
                ' touching; a Top of 2 does not.
                If triangle36_1.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_1.Top + 1
                    triangle36_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_1.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Only X is derived from the tile here; if the pointer is far to the right,
                    ' the tile still gains just one pixel of X this event.
                    formNewPos.X = triangle36_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle36_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_2.MouseMoveEvent
        triangle36_2.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                ' For triangle36_2, a tile lying on both edges leaves the top edge first, and the
                ' Left test applies only after Top has passed 1.
                If triangle36_2.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_2.Top + 1
                    triangle36_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_2.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Starting from the corner (0, 0), successive events give Y 1, then Y 2
                    ' through the top branch; only on the third event, with Left still 0 or 1,
                    ' does this branch start raising X.
                    formNewPos.X = triangle36_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    Private Sub triangle36_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_3.MouseMoveEvent
        triangle36_3.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle36_3.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Y advances from the tile's current Top, so repeated events at the edge
                    ' accumulate: 0, 1, 2, after which the pointer decides Y again.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_3.Top + 1
                    triangle36_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_3.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = triangle36_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Last of the tile handlers, for triangle36_4. It follows the same order: raise the tile,
    ''' check button value 1 and _mouseDown, then pick the top-edge, left-edge or free branch.
    ''' </summary>
    Private Sub triangle36_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_4.MouseMoveEvent
        triangle36_4.BringToFront()


        If e.button = 1 Then
            If _mouseDown Then
                If triangle36_4.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' The horizontal position follows the pointer here. A pointer at X 200 puts
                    ' the tile at X 200 while its Y moves down by one from its current Top.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_4.Top + 1
                    triangle36_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_4.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    ' Reached only when Top is already above 1, so for this tile the vertical
                    ' nudge always takes priority over the horizontal one.
                    formNewPos.X = triangle36_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every other handler, the form repaint is limited to free movement away
                    ' from both edges.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub
End Class
