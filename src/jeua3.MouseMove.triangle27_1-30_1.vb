' Lets the user drag nineteen transparent picture tiles around Panel1 with the left mouse button.
' Every tile has its own MouseMove handler, and all of them share the same body. Each handler
' raises the tile, checks the button and the shared _mouseDown flag, converts the cursor's screen
' position into Panel1 client coordinates and then moves the tile. A tile whose Top or Left is at
' most 1 is pushed one pixel inward on that axis and does not follow the cursor on it. Every
' handler overwrites the form fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so
' those fields hold values from whichever tile moved last. _mouseDown is only read here, never
' written, so it has to be True before any drag has an effect.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse move over triangle27_1, whether or not a button is held. Only the
    ''' BringToFront call below runs on every event; everything after it needs both guards to pass.
    ''' </summary>
    Private Sub triangle27_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_1.MouseMoveEvent
        ' The tile is raised before the button check, so just hovering over it puts it above any
        ' siblings it overlaps. A tile being dragged is therefore drawn over the tiles it passes.
        triangle27_1.BringToFront()
        ' The value 1 is the left button in the ActiveX mouse event arguments. A right or middle
        ' drag, or left pressed together with another button, gives a different value and leaves
        ' the tile where it is.
        If e.button = 1 Then
            ' _mouseDown is a single form field that every one of these handlers reads. While it
            ' is False, holding the left button moves nothing.
            If _mouseDown Then
                ' The top-edge test runs first, so a tile past both the top and left limits gets
                ' only the vertical nudge. The limit is Panel1's top edge plus one:
                ' a tile whose Top is 1 or less takes this branch.
                If triangle27_1.Top <= 1 Then
                    ' MousePosition is the cursor in screen coordinates, and PointToClient turns
                    ' it into Panel1's client coordinates. For example, with Panel1's client
                    ' origin at screen (200,100) and the cursor at (500,300), MouseNewPos becomes
                    ' (300,200).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still follows the cursor in this branch, so a tile held at the top edge
                    ' can slide sideways while it creeps down.
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the cursor here. It is the tile's own Top plus one. Each
                    ' move event in this branch pushes the tile one pixel further down: 0 becomes 1,
                    ' then 2, and so on while the test above stays true.
                    formNewPos.Y = triangle27_1.Top + 1
                    ' Location takes a whole Point, so both coordinates change in one step. Using
                    ' the example above, a tile at Top 0 lands at (300,1).
                    triangle27_1.Location = formNewPos
                    ' Every branch overwrites formPos and MouseCurrentPos, so after any move they
                    ' hold the tile's new location and the cursor point that produced it.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_1.Left <= 1 Then
                    ' This branch is reached only when the top test failed and the tile's Left is at
                    ' most 1: a Left of 1 or less lands here.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top-edge case. X steps right by one from the tile's own
                    ' Left on each move event, for example 1 to 2, while Y follows the
                    ' cursor.
                    formNewPos.X = triangle27_1.Left + 1
                    ' With the cursor at Panel1 point (300,200) and the tile at Left 1, the tile
                    ' moves to (2,200).
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This free-move branch runs whenever Top and Left are both above 1, for
                    ' example Top 2 and Left 40.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The cursor point itself becomes the tile's Location. The tile's top-left
                    ' corner therefore jumps to the cursor instead of keeping the spot inside the
                    ' tile where it was grabbed.
                    formNewPos.X = MouseNewPos.X
                    ' PointToClient gives negative values when the cursor is above or to the left
                    ' of Panel1, so this branch can place the tile at a negative Top or Left. The
                    ' next events then take an edge branch: a cursor Y of -3 puts the tile at -3,
                    ' and later events step it through -2, -1, 0, 1 and 2.
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the whole form immediately. The two edge branches
                    ' leave the redraw to the normal paint cycle that follows a Location change.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same body as the triangle27_1 handler, with triangle27_2 as the tile. A change to the drag
    ''' rules has to be repeated in every handler to keep the tiles behaving alike.
    ''' </summary>
    Private Sub triangle27_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_2.MouseMoveEvent
        triangle27_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The Top test runs before the Left test. A tile at Top 0 and Left 0 therefore
                ' moves to (cursor X, 1), and the Left test can only be reached on a later event,
                ' once Top is above 1.
                If triangle27_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A tile far above the edge, such as Top -10, needs eleven move events to
                    ' reach 1 and a twelfth to reach 2 and leave this branch.
                    formNewPos.Y = triangle27_2.Top + 1
                    triangle27_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle27_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and its children and repaints them at once.
                    ' This happens on every free-move event, so the form is redrawn once per
                    ' cursor step during a drag.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle27_3. It uses the same shared fields and the same three branches as
    ''' the other tiles.
    ''' </summary>
    Private Sub triangle27_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_3.MouseMoveEvent
        triangle27_3.BringToFront()
        ' The button is checked on each event, not once at press time. If the left button is
        ' released mid-drag, the tile stops on the next move even while _mouseDown stays True.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle27_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_3.Top + 1
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_3.Left <= 1 Then
                    ' The cursor is converted here even though only its Y is used, so
                    ' MouseCurrentPos still receives the full cursor point.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle27_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint runs after the shared fields are updated, so anything drawn
                    ' during it sees the new formPos.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle27_4, the same as the others.
    ''' </summary>
    Private Sub triangle27_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_4.MouseMoveEvent
        triangle27_4.BringToFront()
        If e.button = 1 Then
            ' _mouseDown does not record which tile was pressed. Any tile that receives move
            ' events while the flag is True and the left button is held is the one that moves.
            If _mouseDown Then
                If triangle27_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The nudge starts from the tile's own Top, not from formPos. Each tile creeps
                    ' from where it actually is, even when formPos was last written by a different
                    ' tile.
                    formNewPos.Y = triangle27_4.Top + 1
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' As with Top, the step starts from triangle27_4's current Left, so Left 0
                    ' becomes 1 and Left 1 becomes 2.
                    formNewPos.X = triangle27_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle27_5.
    ''' </summary>
    Private Sub triangle27_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_5.MouseMoveEvent
        triangle27_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Only the top and left sides are tested. A Top or Left of any value above 1 goes
                ' to the free-move branch, whatever Panel1's size.
                If triangle27_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_5.Top + 1
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle27_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: with the cursor at Panel1 point (45,60) and the tile at Top 30 and
                    ' Left 20, the tile moves to (45,60).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle27_6.
    ''' </summary>
    Private Sub triangle27_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_6.MouseMoveEvent
        triangle27_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Boundary case: a Top of exactly 1 takes this branch and becomes 2, while a Top
                ' of 2 goes on to the later tests.
                If triangle27_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_6.Top + 1
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A Left of exactly 1 becomes 2 here. On the next event the free branch hands
                    ' X back to the cursor.
                    formNewPos.X = triangle27_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle28_1.
    ''' </summary>
    Private Sub triangle28_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_1.MouseMoveEvent
        triangle28_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle28_1.Top <= 1 Then
                    ' Each branch makes its own PointToClient call, which reads MousePosition when
                    ' the call runs. The handler uses nothing from its event arguments except
                    ' e.button.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_1.Top + 1
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle28_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' As in every free-move branch, both coordinates come from the cursor, so the
                    ' tile follows it on both axes.
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle28_2.
    ''' </summary>
    Private Sub triangle28_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_2.MouseMoveEvent
        triangle28_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle28_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is one pixel per move event, so the speed of leaving the edge
                    ' depends on how many move events arrive, not on how far the cursor travels.
                    formNewPos.Y = triangle28_2.Top + 1
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle28_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle28_3.
    ''' </summary>
    Private Sub triangle28_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_3.MouseMoveEvent
        triangle28_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A tile past both limits, for example Top -2 and Left -5, is corrected on Top
                ' first: -1, 0, 1, 2. Only after that can its Left be nudged.
                If triangle28_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_3.Top + 1
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle28_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle28_4.
    ''' </summary>
    Private Sub triangle28_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_4.MouseMoveEvent
        triangle28_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle28_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_4.Top + 1
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle28_4.Left + 1
                    ' Y tracks the cursor while X is held near the left edge, so the tile can
                    ' still be dragged up and down along that side.
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle28_5.
    ''' </summary>
    Private Sub triangle28_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_5.MouseMoveEvent
        triangle28_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle28_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_5.Top + 1
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle28_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Setting Location goes through the control's normal move handling, so the
                    ' edge branches need no separate refresh call.
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle28_6.
    ''' </summary>
    Private Sub triangle28_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_6.MouseMoveEvent
        triangle28_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle28_6.Top <= 1 Then
                    ' The conversion uses Panel1 as the reference, and the Location set below is
                    ' in the coordinates of the tile's parent control.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_6.Top + 1
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle28_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle29_1.
    ''' </summary>
    Private Sub triangle29_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_1.MouseMoveEvent
        triangle29_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle29_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_1.Top + 1
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle29_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle29_2.
    ''' </summary>
    Private Sub triangle29_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_2.MouseMoveEvent
        triangle29_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle29_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_2.Top + 1
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos receives the converted point from this event, so it lags the
                    ' real cursor only by the time until the next move event.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle29_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle29_3.
    ''' </summary>
    Private Sub triangle29_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_3.MouseMoveEvent
        triangle29_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle29_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_3.Top + 1
                    triangle29_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle29_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_3.Location = formNewPos
                    ' formPos always matches the Location just set, since both take the same
                    ' formNewPos value.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle29_4.
    ''' </summary>
    Private Sub triangle29_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_4.MouseMoveEvent
        triangle29_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle29_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_4.Top + 1
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle29_4.Left + 1
                    ' Example: with the tile at Left -1 and the cursor at Panel1 point (10,75),
                    ' the tile moves to (0,75).
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle29_5.
    ''' </summary>
    Private Sub triangle29_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_5.MouseMoveEvent
        triangle29_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle29_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_5.Top + 1
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle29_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    ' The cursor point is stored even though X was not taken from it, so the
                    ' cursor and the tile can differ in X after this branch.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle29_6.
    ''' </summary>
    Private Sub triangle29_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_6.MouseMoveEvent
        triangle29_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle29_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_6.Top + 1
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle29_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' After this step the tile's Left is one more than before, while its Top
                    ' equals the cursor's Y.
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle30_1, the last tile handled here, with the same body as the rest.
    ''' </summary>
    Private Sub triangle30_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_1.MouseMoveEvent
        triangle30_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle30_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: a tile at Top 1 with the cursor at Panel1 point (120,-4) moves to
                    ' (120,2). The cursor's Y is ignored here.
                    formNewPos.Y = triangle30_1.Top + 1
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle30_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Example: with Top 5 and Left 8 and the cursor at Panel1 point (64,33), this
                    ' branch places the tile at (64,33) and then repaints the form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
End Class
