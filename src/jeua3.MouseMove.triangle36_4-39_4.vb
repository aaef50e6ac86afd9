' Lets the user drag nineteen triangle pieces around Panel1 with the left mouse button, with one
' handler per piece and the same three-way rule in each. Every handler first raises its piece.
' Then, only while button 1 is held and the form's _mouseDown flag is set, it reads the pointer,
' converts it to Panel1 coordinates and puts the piece's top-left corner there. A piece at or
' within a pixel of the top or left edge is instead stepped one pixel inward on that axis per
' event, while the other axis follows the pointer. Every branch writes the shared formNewPos,
' MouseNewPos, formPos and MouseCurrentPos fields, so the last piece moved leaves its values in
' them. _mouseDown is only read here, so nothing moves until it is set elsewhere.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle36_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_4.MouseMoveEvent
        ' Raising the piece comes before the button and flag tests. So every move event this piece
        ' receives puts it above its sibling pieces, even when nothing is being dragged.
        triangle36_4.BringToFront()
        ' Button value 1 means the left button alone. Because the test is for equality, a move
        ' with the left button plus another button held reports a different value and leaves the
        ' piece where it is.
        If e.button = 1 Then
            ' The handler never changes _mouseDown. The piece follows the pointer only while that
            ' flag is already set when the move arrives.
            If _mouseDown Then
                ' The top edge is tested before the left edge. When both hold, only the top nudge
                ' happens and X still follows the pointer. The one-pixel margin counts a piece
                ' within a pixel of Panel1's top as touching.
                If triangle36_4.Top <= 1 Then
                    ' The pointer is read from the form's MousePosition, in screen coordinates,
                    ' and converted to Panel1's, rather than taken from the coordinates carried in e.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the pointer here. It climbs one pixel per move event from
                    ' the piece's own Top. For example, with the piece at (120, 0) and the pointer
                    ' at (200, 3), the piece goes to (200, 1). Several moves may be needed
                    ' before the top test stops holding.
                    formNewPos.Y = triangle36_4.Top + 1
                    ' Location takes a copy of the Point structure. The next handler can then
                    ' overwrite formNewPos without moving this piece again.
                    triangle36_4.Location = formNewPos
                    ' formPos and MouseCurrentPos get the same values in every branch. After any
                    ' move they hold this piece's new corner and the pointer position that led to
                    ' it.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X climbs one pixel per event from the piece's own Left while Y follows the
                    ' pointer. For example, from (1, 80) with the pointer at (0, 250), the piece
                    ' goes to (2, 250).
                    formNewPos.X = triangle36_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This branch is reached only when Top and Left are both at least 2. A piece
                    ' within a pixel of either edge is therefore stepped inward before the pointer
                    ' takes over both axes again.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The piece's top-left corner goes onto the pointer itself, with no offset for
                    ' where the piece was grabbed. For example, grabbing a piece at (100, 100)
                    ' near its middle, at (130, 120), makes it jump so its corner sits at (130,
                    ' 120).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the form after the move. The two edge branches
                    ' rely on the Location change alone.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A drag past Panel1's top edge shows how the branches hand over. With the pointer at (200,
    ''' -30), the free branch places the piece at (200, -30). On the next event Top is -30, so the
    ''' top branch sets Y to -29 while X keeps tracking the pointer.
    ''' </summary>
    Private Sub triangle36_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_5.MouseMoveEvent
        triangle36_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Negative Tops also pass this test, so a piece dragged above Panel1 is pushed
                ' down one pixel per event however far the pointer goes. Starting from Top -30, it
                ' takes 32 move events to reach Top 2.
                If triangle36_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' One-pixel step from this piece's own Top.
                    formNewPos.Y = triangle36_5.Top + 1
                    triangle36_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' While this branch runs, Y follows the pointer freely, even past Panel1's
                    ' bottom. Only the left edge is held.
                    formNewPos.X = triangle36_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both edge tests use the piece's current Top and Left, not the pointer. The branch chosen
    ''' therefore depends on where the piece already is, not on where the pointer is heading.
    ''' </summary>
    Private Sub triangle36_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_6.MouseMoveEvent
        triangle36_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Trace from the corner: the piece is at (0, 0) and the pointer at (-10, -10). Two
                ' events give (-10, 1) and then (-10, 2), and only after that does the left branch
                ' start stepping X.
                If triangle36_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step starts from this piece's own Top.
                    formNewPos.Y = triangle36_6.Top + 1
                    triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle36_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Continuing that trace, with Top at 2 and Left at -10 this line steps X to
                    ' -9. Eleven more events bring Left to 2.
                    formNewPos.X = triangle36_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A piece at Top 1 needs a single event to reach Top 2. After that, the pointer drives both
    ''' axes on the following event.
    ''' </summary>
    Private Sub triangle37_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_1.MouseMoveEvent
        triangle37_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle37_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows by one even when the pointer is much lower. From Top 0 with pointer
                    ' Y at 400, two events give Y 1 and then Y 2, and only the third jumps to Y
                    ' 400 through the free branch.
                    formNewPos.Y = triangle37_1.Top + 1
                    triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The X and Y of formNewPos are set one at a time, in place, before the whole Point is copied
    ''' to Location. Both are assigned in every branch, so values left by another piece's drag never
    ''' reach this piece.
    ''' </summary>
    Private Sub triangle37_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_2.MouseMoveEvent
        triangle37_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle37_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_2.Top + 1
                    triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh on the form repaints the form and its child controls, not only the
                    ' moved piece.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A drag that brushes the left edge is held there. A pointer at (-40, 90) first puts the piece
    ''' at (-40, 90) through the free branch. On the next event, Top 90 fails the top test and Left
    ''' -40 passes the left test, so X rises to -39 while Y keeps following.
    ''' </summary>
    Private Sub triangle37_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_3.MouseMoveEvent
        triangle37_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle37_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_3.Top + 1
                    triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_3.Left <= 1 Then
                    ' Left of 1, 0 or any negative value passes this test. In this branch X moves
                    ' exactly one pixel right per event, whatever the pointer's X.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' No test here looks at the right or bottom edges. A pointer at (900, 700) in Panel1
    ''' coordinates puts the piece's corner there through the free branch, whatever Panel1's size.
    ''' </summary>
    Private Sub triangle37_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_4.MouseMoveEvent
        triangle37_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle37_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_4.Top + 1
                    triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' MousePosition is read when the handler runs. If several moves are queued, each one places
    ''' the piece at the pointer's position at that moment rather than at the point where that move
    ''' happened.
    ''' </summary>
    Private Sub triangle37_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_5.MouseMoveEvent
        triangle37_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle37_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step builds on Top as it was before this event. Location is set right
                    ' after, so the next event sees a Top one larger.
                    formNewPos.Y = triangle37_5.Top + 1
                    triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Handles clause ties this method to the piece, and the body also names triangle37_6
    ''' directly. Reusing it for another piece means changing every reference, not only the clause.
    ''' </summary>
    Private Sub triangle37_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_6.MouseMoveEvent
        triangle37_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle37_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle37_6.Top + 1
                    triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle37_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle37_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calling BringToFront on each event keeps the dragged piece drawn above any piece it passes
    ''' over, because every move raises it again.
    ''' </summary>
    Private Sub triangle38_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_1.MouseMoveEvent
        triangle38_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle38_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_1.Top + 1
                    triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' PointToClient maps screen coordinates into Panel1's client area. Moving the whole window
    ''' therefore leaves the piece at the same place relative to Panel1 for a given pointer spot on
    ''' Panel1.
    ''' </summary>
    Private Sub triangle38_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_2.MouseMoveEvent
        triangle38_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle38_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_2.Top + 1
                    triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releasing the left button between events stops movement at once, because e.button then no
    ''' longer equals 1, even if _mouseDown stays set.
    ''' </summary>
    Private Sub triangle38_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_3.MouseMoveEvent
        triangle38_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle38_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_3.Top + 1
                    triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each step is one pixel per event, so how fast a piece clears an edge depends on how many
    ''' move events arrive, not on how far the pointer travels. From Left -100, 102 events are
    ''' needed to reach Left 2.
    ''' </summary>
    Private Sub triangle38_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_4.MouseMoveEvent
        triangle38_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle38_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_4.Top + 1
                    triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edge steps happen one axis per event. The piece is at Top 1 and Left 0, with the pointer at
    ''' (0, 50). This event sets the piece to (0, 2). The next one finds Top at 2, takes the left
    ''' branch and gives (1, 50).
    ''' </summary>
    Private Sub triangle38_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_5.MouseMoveEvent
        triangle38_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle38_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_5.Top + 1
                    triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' MouseNewPos and formNewPos are overwritten in every branch, so their earlier values never
    ''' affect where this piece goes. Only the piece's own Top or Left and the current pointer do.
    ''' </summary>
    Private Sub triangle38_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_6.MouseMoveEvent
        triangle38_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle38_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle38_6.Top + 1
                    triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle38_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle38_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' With the pointer resting inside Panel1 away from the edges, repeated events give the piece
    ''' the same Location each time. The position stays the same, but the form is still repainted on
    ''' each event.
    ''' </summary>
    Private Sub triangle39_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_1.MouseMoveEvent
        triangle39_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle39_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_1.Top + 1
                    triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the Location change, so the form is redrawn with the
                    ' piece already in its new place.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The left test runs only after the top test fails. A piece in Panel1's top-left corner
    ''' therefore clears the top edge before its X is held.
    ''' </summary>
    Private Sub triangle39_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_2.MouseMoveEvent
        triangle39_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle39_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_2.Top + 1
                    triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves reach this method only through the Handles clause on the ActiveX control's own
    ''' MouseMoveEvent. Its e carries the button state tested below.
    ''' </summary>
    Private Sub triangle39_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_3.MouseMoveEvent
        triangle39_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' At Top 1 with the pointer at Y 1, the piece still moves to Y 2, because this
                ' branch takes Y from Top rather than from the pointer.
                If triangle39_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_3.Top + 1
                    triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the last of the nineteen handlers, with the same three branches. Changing the edge
    ''' margin or the step size means editing the matching lines in every handler.
    ''' </summary>
    Private Sub triangle39_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_4.MouseMoveEvent
        triangle39_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle39_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle39_4.Top + 1
                    triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle39_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs only when the piece is clear of both the top and left edges.
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
