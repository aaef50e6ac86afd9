' Lets the user drag picture tiles, hosted in TransPicture ActiveX controls, around Panel1 with
' the mouse. Every handler follows the same path: raise the tile, require button value 1 and the
' form-level _mouseDown flag, read the pointer in Panel1's client coordinates, and place the
' tile's top-left corner at that point. A tile whose Top or Left is 1 or less is instead pushed
' one pixel inward per event on that axis, while the other axis tracks the pointer. All handlers
' share formNewPos, MouseNewPos, formPos and MouseCurrentPos, so those fields describe the latest
' step of whichever tile moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every pointer move over triangle36_4, with or without a button held. Nothing in
    ''' these handlers sets or clears _mouseDown, so a drag only happens if that flag is already
    ''' True when the moves arrive.
    ''' </summary>
    Private Sub triangle36_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_4.MouseMoveEvent
        ' Called before any button test, so simply hovering over the tile raises it above its
        ' siblings. During a drag this keeps the moving tile drawn over the tiles it crosses.
        triangle36_4.BringToFront()
        ' The ActiveX event carries a VB-style button mask, where 1 is the left button alone. A
        ' right-button move or a left-plus-right move (mask 2 or 3) fails this equality test, so
        ' it only raises the tile.
        If e.button = 1 Then
            ' The flag is read here and never written. While it stays False, the tile is raised
            ' but never moves.
            If _mouseDown = True Then
                ' Example: a tile whose Top is 1 or less takes this branch.
                ' Because this test comes first, a tile at the top-left corner gets only the
                ' downward nudge, and the left rule applies only once the top test fails.
                If triangle36_4.Top <= 1 Then
                    ' Control.MousePosition is the pointer's screen position at the moment of the
                    ' call, not the coordinates in e. PointToClient converts it to Panel1's space:
                    ' a pointer at screen (500, 300) over a panel whose client origin is at screen
                    ' (100, 100) gives (400, 200).
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' While the tile is pinned against the top, X still follows the pointer, so a
                    ' top-edge drag slides the tile sideways.
                    formNewPos.X = MouseNewPos.X
                    ' Y does not take the pointer's value. It grows by one pixel per move event,
                    ' starting from the tile's own Top. Example: the tile at
                    ' (200, 0) and a pointer at (230, 0) give (230, 1).
                    formNewPos.Y = triangle36_4.Top + 1
                    ' Location is measured in the tile's parent's client space, so the Panel1
                    ' point lands exactly at the tile's corner only when that parent is Panel1.
                    ' The grab offset inside the tile is not kept, so the corner jumps under the
                    ' pointer.
                    triangle36_4.Location = formNewPos

                    ' formNewPos is shared by every handler. Each branch rewrites both of its
                    ' coordinates before use, so no value from another tile's step carries over.
                    formPos = formNewPos
                    ' At the end of every branch, formPos and MouseCurrentPos hold the point just
                    ' applied and the pointer reading, whichever branch ran.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_4.Left <= 1 Then
                    ' Example: a tile at Left -3 steps to -2, -1, 0, 1 and 2 over five events. At
                    ' Left 2 the general branch takes over and X snaps to the pointer.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' The same nudge on the other axis. Example: the tile at (1, 150) and
                    ' a pointer at (0, 180) give (2, 180), so the tile moves right one pixel per
                    ' event while Y follows the pointer.
                    formNewPos.X = triangle36_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' General case, reached when both Top and Left are 2 or more. The tile follows
                    ' the pointer on both axes, and no upper bound is applied to either one.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Example: a pointer at Panel1 (120, 75) puts the tile's top-left at (120, 75)
                    ' in a single step, whatever its previous location.
                    triangle36_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Only this branch forces a repaint. Refresh invalidates the whole form and
                    ' its children and repaints at once, so the moved tile and the area it left
                    ' are drawn before the next event. The edge branches leave repainting to the
                    ' usual paint cycle after the Location change.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle36_4. A nudge here starts from the tile's own Top or
    ''' Left.
    ''' </summary>
    Private Sub triangle36_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_5.MouseMoveEvent
        ' Raised on every move, so when tiles overlap, the one that last received a move event is
        ' drawn on top.
        triangle36_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: with Top at 0 and the button held, the first event gives Top 1 and the
                ' second gives Top 2. On the third event Top 2 fails this test, so the tile snaps
                ' to the pointer's Y.
                If triangle36_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    ' The pointer's Y is read into MouseNewPos but not used here. Even with the
                    ' pointer far below, the tile moves down only one pixel per event.
                    formNewPos.Y = triangle36_5.Top + 1
                    triangle36_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle36_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle36_6 only. The handler ignores sender and names its tile directly on every
    ''' line, so a copy made for another tile must change each of those references as well as the
    ''' Handles clause.
    ''' </summary>
    Private Sub triangle36_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_6.MouseMoveEvent
        triangle36_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: a general-branch event with the pointer at Panel1 Y -10 sets Top to
                ' -10. The next event lands here and moves Y to -9, so the tile creeps back down
                ' one pixel per event instead of following the pointer.
                If triangle36_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle36_6.Top + 1
                    triangle36_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle36_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The position comes from Control.MousePosition rather than from the coordinates in e, so the
    ''' result does not depend on the units or origin the ActiveX event reports.
    ''' </summary>
    Private Sub triangle37_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_1.MouseMoveEvent
        triangle37_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A tile at Top -5 climbs to -4, -3 and so on, one pixel per event. Seven events
                ' bring it to Top 2, and the eighth snaps it to the pointer's Y.
                If triangle37_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' While this branch runs, the left rule is skipped, so X follows the pointer
                    ' even to negative values. A tile at (0, 0) with the pointer at Panel1 (-20,
                    ' 5) goes to (-20, 1).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_1.Top + 1
                    triangle37_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle37_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the same rules as the other tile handlers. If the drag behaviour changes, the
    ''' one-pixel step, the edge threshold of 1 and the field updates must be changed in all of them
    ''' together.
    ''' </summary>
    Private Sub triangle37_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_2.MouseMoveEvent
        triangle37_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle37_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_2.Top + 1
                    triangle37_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' Starting at Left 1, one event gives Left 2, after which this tile no longer
                    ' counts as being at the left edge.
                    formNewPos.X = triangle37_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nudges happen only as move events arrive. If the pointer stops while the tile sits on an
    ''' edge, the tile stays put until the pointer moves again.
    ''' </summary>
    Private Sub triangle37_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_3.MouseMoveEvent
        triangle37_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle37_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_3.Top + 1
                    ' Y here never depends on the pointer; only the number of events decides how
                    ' far the tile drops.
                    triangle37_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle37_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Repaints the whole form synchronously on each general move, so the cost
                    ' depends on everything drawn on the form, not only this tile.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A Top or Left of exactly 2 already counts as away from the edge; only values of 1 or less
    ''' trigger a nudge.
    ''' </summary>
    Private Sub triangle37_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_4.MouseMoveEvent
        triangle37_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle37_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_4.Top + 1
                    triangle37_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' After the nudge, X is the old Left plus one and Y is the pointer's. For
                    ' example, Left 0 with the pointer at Y 40 gives (1, 40).
                    formNewPos.X = triangle37_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle37_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_5.MouseMoveEvent
        ' BringToFront reorders the tile only among the controls that share its parent; it does
        ' not raise the parent itself.
        triangle37_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle37_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_5.Top + 1
                    triangle37_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle37_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_5.Location = formNewPos

                    formPos = formNewPos
                    ' MouseCurrentPos holds Panel1 client coordinates, while formPos holds the
                    ' tile's Location in its parent's space. They are equal after this branch
                    ' because it copies one into the other.
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle37_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_6.MouseMoveEvent
        triangle37_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The top branch wins over the left one. A tile at (-4, -4) climbs one pixel per
                ' event in Y while X tracks the pointer, and the left rule is not consulted until
                ' Top reaches 2.
                If triangle37_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_6.Top + 1
                    triangle37_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle37_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every handler writes the same shared fields, so after a move they describe this tile's step
    ''' only until a move on another tile overwrites them.
    ''' </summary>
    Private Sub triangle38_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_1.MouseMoveEvent
        triangle38_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle38_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_1.Top + 1
                    triangle38_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' Example: a tile at Left -2 goes to -1 on this event, and Y takes the
                    ' pointer's value.
                    formNewPos.X = triangle38_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_2.MouseMoveEvent
        triangle38_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The edge tests read the Top and Left set on the previous event, so each choice
                ' of branch is based on where the tile was, not on where the pointer is now.
                If triangle38_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_2.Top + 1
                    triangle38_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle38_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the button is released while the tile is still at Top 1 or less, the tile stays there;
    ''' nothing here completes the nudge afterwards.
    ''' </summary>
    Private Sub triangle38_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_3.MouseMoveEvent
        triangle38_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle38_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_3.Top + 1
                    triangle38_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle38_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come from the same pointer reading, so X and Y always
                    ' belong to the same moment.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_4.MouseMoveEvent
        triangle38_4.BringToFront()
        If e.button = 1 Then
            ' _mouseDown is a single form-level flag, not one per tile. While it is set,
            ' left-button moves over any of these tiles drag that tile.
            If _mouseDown = True Then
                If triangle38_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_4.Top + 1
                    triangle38_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle38_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The tile takes the pointer point as its new corner, so a pointer at (300,
                    ' 12) leaves Top at 12 and keeps the tile out of both edge branches on the
                    ' next event.
                    triangle38_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_5.MouseMoveEvent
        triangle38_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle38_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_5.Top + 1
                    triangle38_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' One pixel per event: a tile at Left -10 needs twelve events to reach Left 2.
                    formNewPos.X = triangle38_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_5.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle38_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_6.MouseMoveEvent
        triangle38_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top is an integer in parent coordinates, so a tile pushed above its parent by
                ' any amount gets this nudge, however far off it is.
                If triangle38_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_6.Top + 1
                    triangle38_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle38_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_6.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle39_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_1.MouseMoveEvent
        triangle39_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: a general-branch event with the pointer at (-3, -3) puts the tile at
                ' (-3, -3). Later events raise Y by one each while X follows the pointer. Once Top
                ' reaches 2, the left rule applies only if the pointer has kept Left at 1 or less.
                If triangle39_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_1.Top + 1
                    triangle39_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle39_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_1.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle39_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_2.MouseMoveEvent
        triangle39_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle39_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_2.Top + 1
                    triangle39_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle39_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reached whenever both edges are clear. No offset or grid is applied, so the
                    ' tile can come to rest on any pixel.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_2.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle39_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_3.MouseMoveEvent
        triangle39_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The tests run in the same order as in every other handler here: top edge, then
                ' left edge, then free drag.
                If triangle39_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_3.Top + 1
                    triangle39_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    ' Y follows the pointer even above the panel's top. A pointer at Y -8 gives
                    ' Top -8, which sends the next event into the top branch.
                    formNewPos.X = triangle39_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_3.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like the other handlers, it does all its work inside the move event. Releasing the button
    ''' changes nothing here unless _mouseDown or the reported button mask changes.
    ''' </summary>
    Private Sub triangle39_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_4.MouseMoveEvent
        triangle39_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle39_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_4.Top + 1
                    triangle39_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = triangle39_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())

                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_4.Location = formNewPos

                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' The repaint runs after the shared fields are updated, so any painting code
                    ' that reads them sees this step's values.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
