' Lets the user drag triangle tiles around the board with the left mouse button, with one handler
' per tile bound by Handles to that tile's MouseMoveEvent. Every handler first raises its tile in
' z-order. Then, while the left button is reported and _mouseDown is True, it converts the screen
' pointer to Panel1 client coordinates and places the tile's top-left corner there. A tile already
' at or past the top or left edge is instead moved inward one pixel per event on that axis. All
' handlers write the same variables MouseNewPos, formNewPos, formPos and MouseCurrentPos, so these
' hold the values from whichever tile moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each move event over triangle33_3 lands here, with or without a button held. The tile moves
    ''' only when both checks below pass, and then exactly one of three placements runs, chosen from
    ''' the tile's Top and Left as they stand before this event.
    ''' </summary>
    Private Sub triangle33_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_3.MouseMoveEvent
        ' BringToFront runs before the button test, so just passing the pointer over the tile
        ' lifts it above its sibling controls.
        triangle33_3.BringToFront()
        ' e.button is a button mask in which 1 means the left button alone. With left and right
        ' held together the value is 3, and the tile does not move.
        If e.button = 1 Then
            ' Both checks must pass: the left button must be down in this event and _mouseDown
            ' must be True. Whatever sets and clears that flag therefore decides when a drag
            ' starts and ends.
            If _mouseDown = True Then


                ' The tile is treated as on the top edge when its Top is at most one pixel past
                ' the top of Panel1, the board's client area. For example, a Top of 1 counts and 2 does
                ' not.
                If triangle33_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the pointer here. It grows by one from the tile's
                    ' own Top, so two move events on the edge starting from Y = 0 leave it at
                    ' 2, while X still follows the pointer.
                    formNewPos.Y = triangle33_3.Top + 1
                    ' Location is a property that returns a Point structure, so the position is
                    ' built in formNewPos and assigned in one piece.
                    triangle33_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are overwritten here and in every branch of
                    ' every handler, so after any event they describe the latest move of whichever
                    ' tile fired last.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The left test is reached only when Top is above 1, so a tile in the corner
                    ' always takes the top branch first. Example: at Top 0, Left 0 with the
                    ' pointer at client (-5, 20), the top branch gives (-5, 1), then (-5, 2). Only
                    ' on the third event, with Top 2, does the left branch start raising X.
                    If triangle33_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' This mirrors the top edge. X grows by one per event from the tile's
                        ' own Left, while Y follows the pointer.
                        formNewPos.X = triangle33_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else

                        ' Control.MousePosition is in screen coordinates. It is converted to Panel1's
                        ' and assigned to Location with no offset for where on the tile it was grabbed,
                        ' so the tile's top-left corner jumps to the pointer.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Only this branch repaints. Refresh invalidates the form and its child
                        ' controls and redraws them at once, while the edge branches move the tile
                        ' without this call.
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle33_4 makes the same three-way choice. Free-branch example: if Panel1's client origin
    ''' is at screen (100, 50) and the pointer is at screen (180, 90), PointToClient gives (80, 40),
    ''' and the tile's corner is set there.
    ''' </summary>
    Private Sub triangle33_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_4.MouseMoveEvent
        triangle33_4.BringToFront()
        If e.button = 1 Then
            ' With the left button down but _mouseDown False, nothing is recorded, so the shared
            ' values keep what the last moving tile left in them.
            If _mouseDown = True Then


                ' Top is in the coordinates of the tile's parent, while every new position comes
                ' from Panel1's client coordinates. The two agree only when the tile sits directly
                ' in Panel1.
                If triangle33_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Counting events: from a Top of -10, each event adds one, so twelve events
                    ' bring the tile to Top 2, the first value that fails the test.
                    formNewPos.Y = triangle33_4.Top + 1
                    triangle33_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' A Left of 0, any negative value, or exactly 1 holds the tile here. Its Y
                    ' stays free, so the tile can slide along the left side while its X climbs.
                    If triangle33_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle33_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else

                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle33_5 repeats the logic. The branch depends on where the tile already is, not where
    ''' the pointer is. If the pointer jumps 15 pixels above Panel1, the free branch first puts the
    ''' tile at Top -15, and only from the next event does the top branch step it to -14, -13 and so
    ''' on.
    ''' </summary>
    Private Sub triangle33_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_5.MouseMoveEvent
        triangle33_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                ' PointToClient returns negative values for a pointer above or to the left of
                ' Panel1, which is how a Top of 0 or less comes about.
                If triangle33_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' X keeps following the pointer here, so a tile held at the top edge can still
                    ' be slid sideways while it moves down one pixel per event.
                    formNewPos.Y = triangle33_5.Top + 1
                    triangle33_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle33_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle33_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else

                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle33_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh comes last, after Location and the shared values are set, so the
                        ' redraw shows the tile at its new place.
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' In triangle33_6 the position comes from Control.MousePosition, read when the handler runs,
    ''' not from coordinates carried in e. Only e.button is taken from the event.
    ''' </summary>
    Private Sub triangle33_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle33_6.MouseMoveEvent
        triangle33_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                ' Top and Left are tested with less-than-or-equal, so 0 and every negative value
                ' count too, not just 1.
                If triangle33_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle33_6.Top + 1
                    triangle33_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle33_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left grows from the tile's present Left and not from formNewPos, so an
                        ' earlier drag of another tile leaves no trace in this value.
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' In triangle34_1, as in every handler, each branch writes both X and Y of the shared
    ''' formNewPos before Location is set. No coordinate from another tile's drag can therefore
    ''' reach this tile.
    ''' </summary>
    Private Sub triangle34_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_1.MouseMoveEvent
        triangle34_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                ' Only the top and left edges are tested. Toward the right and bottom, the tile
                ' follows the pointer past Panel1's size with no limit.
                If triangle34_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_1.Top + 1
                    triangle34_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle34_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left-edge example: with Left 0 and the pointer at client (-30, 75), the
                        ' tile goes to (1, 75). Left 1 still passes, so the next event gives (2,
                        ' 75). If the pointer stays at X -30, the free branch then sends the tile
                        ' back to -30 and the cycle repeats.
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Because the tile's corner jumps to the pointer, the first free move shifts triangle34_2 by
    ''' its grab offset. Grabbed 10 pixels in from the corner of a tile at (50, 50), the pointer is
    ''' at client (60, 60), and the tile is placed there.
    ''' </summary>
    Private Sub triangle34_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_2.MouseMoveEvent
        triangle34_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                ' Top is read before this event moves the tile, so the branch depends on where the
                ' previous event left it.
                If triangle34_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_2.Top + 1
                    triangle34_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle34_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles binds this handler to triangle34_3's MouseMoveEvent alone, so it runs only for moves
    ''' that control reports. Dragging another tile never enters here.
    ''' </summary>
    Private Sub triangle34_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_3.MouseMoveEvent
        triangle34_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle34_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_3.Top + 1
                    triangle34_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The order of the tests matters: a tile with Top 0 and Left 0 takes the top
                    ' branch, which leaves X on the pointer instead of stepping it.
                    If triangle34_3.Left <= 1 Then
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' In the free branch the new location equals MouseNewPos, so formPos and MouseCurrentPos end
    ''' up equal. In the edge branches they differ on one axis: for example (37, 1) against (37, -8)
    ''' when the pointer is at (37, -8) over a tile at Top 0.
    ''' </summary>
    Private Sub triangle34_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_4.MouseMoveEvent
        triangle34_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle34_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_4.Top + 1
                    triangle34_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' A tile reaches this test only with Top above 1, so the pointer's Y is used
                    ' as is, even if it lies below Panel1.
                    If triangle34_4.Left <= 1 Then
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Diagonal example for triangle34_5: a tile at (0, 5) with the pointer at client (-3, 40) has
    ''' Top 5, so it takes the left branch and goes to (1, 40). The next event still finds Left 1
    ''' and gives (2, 40), after which the tile follows the pointer again.
    ''' </summary>
    Private Sub triangle34_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_5.MouseMoveEvent
        triangle34_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle34_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_5.Top + 1
                    triangle34_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle34_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle34_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle34_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else

                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle34_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' MouseNewPos is set by the same PointToClient call in every branch of triangle34_6. It
    ''' therefore always carries the raw pointer in Panel1's coordinates, even where the tile is
    ''' held back on one axis.
    ''' </summary>
    Private Sub triangle34_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle34_6.MouseMoveEvent
        triangle34_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                ' A Top of exactly 1 still counts, so a tile placed at Y 1 by an earlier event
                ' takes this branch once more and moves to 2.
                If triangle34_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle34_6.Top + 1
                    triangle34_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle34_6.Left <= 1 Then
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Each handler raises its own tile on every event. With overlapping tiles, the one the pointer
    ''' last moved over is drawn on top, whether or not it was dragged.
    ''' </summary>
    Private Sub triangle35_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_1.MouseMoveEvent
        triangle35_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle35_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_1.Top + 1
                    triangle35_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle35_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' PointToClient uses Panel1's screen placement at the moment of the call. If the form moves
    ''' between events, positions are still taken relative to Panel1's current client area.
    ''' </summary>
    Private Sub triangle35_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_2.MouseMoveEvent
        triangle35_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle35_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_2.Top + 1
                    triangle35_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle35_2.Left <= 1 Then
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' A tile dragged past the top-left corner can alternate between branches. The top branch runs
    ''' while Top is 1 or less, then the left branch while Left is 1 or less, and once both exceed 1
    ''' the tile snaps back under the pointer wherever it is.
    ''' </summary>
    Private Sub triangle35_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_3.MouseMoveEvent
        triangle35_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle35_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_3.Top + 1
                    triangle35_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle35_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle35_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle35_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else

                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle35_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' The branches differ only in how X and Y are chosen: the pointer on both axes, the tile's own
    ''' Top plus one for Y, or its own Left plus one for X. For example, a tile at (40, 1) with the
    ''' pointer at (90, 90) goes to (90, 2) in one event.
    ''' </summary>
    Private Sub triangle35_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_4.MouseMoveEvent
        triangle35_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle35_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_4.Top + 1
                    triangle35_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle35_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing in this handler changes _mouseDown. While it stays True and the left button is
    ''' reported, every move keeps repositioning triangle35_5.
    ''' </summary>
    Private Sub triangle35_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_5.MouseMoveEvent
        triangle35_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle35_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_5.Top + 1
                    triangle35_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle35_5.Left <= 1 Then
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Top and Left are whole pixels, so each edge event moves triangle35_6 exactly one pixel on
    ''' the held axis.
    ''' </summary>
    Private Sub triangle35_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle35_6.MouseMoveEvent
        triangle35_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle35_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle35_6.Top + 1
                    triangle35_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle35_6.Left <= 1 Then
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' With the pointer held at client (5, 0) over a tile at Top 0, events step the tile to Y 1,
    ''' then Y 2, and then the free branch sends it back to Y 0. The tile thus repeats a three-event
    ''' cycle along the top while X stays at 5.
    ''' </summary>
    Private Sub triangle36_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_1.MouseMoveEvent
        triangle36_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle36_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_1.Top + 1
                    triangle36_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle36_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' A tile whose Top and Left both exceed 1 always takes the free branch, the only one that
    ''' refreshes the form, so ordinary drags inside the board repaint on every event.
    ''' </summary>
    Private Sub triangle36_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_2.MouseMoveEvent
        triangle36_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                If triangle36_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_2.Top + 1
                    triangle36_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle36_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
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
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle36_3 behaves like the rest. On the top edge its X is the pointer's, so a pointer at
    ''' client (120, -40) over a tile at Top 1 places the tile at (120, 2).
    ''' </summary>
    Private Sub triangle36_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_3.MouseMoveEvent
        triangle36_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then


                ' Like every handler, this tests its own tile's Top against Panel1's top, so
                ' each tile is pushed back on its own.
                If triangle36_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This tile's own Top is what grows here.
                    formNewPos.Y = triangle36_3.Top + 1
                    triangle36_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This test is reached only when Top exceeds 1. For this tile at (1, 30) with
                    ' the pointer at (60, 70), it yields (2, 70).
                    If triangle36_3.Left <= 1 Then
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
                        ' Refresh follows the updates to the shared values. Nothing later in this
                        ' handler reads them, so the order of these last steps does not change
                        ' what is drawn.
                        Refresh()
                    End If
                End If


            End If
        End If
    End Sub

End Class
