' Lets the user drag the pieces named triangle55_5 through triangle58_5 with the mouse, with one
' MouseMoveEvent handler per piece and every handler built to the same pattern. On each move event
' a handler raises its piece in z-order. Then, if button 1 is reported and the shared _mouseDown
' flag is True, it converts the screen pointer position into Panel1 client coordinates and puts
' the piece there. A piece whose Top or Left is 1 or less is instead stepped one pixel along that
' axis per event. All handlers write the same form-level fields (MouseNewPos, formNewPos, formPos
' and MouseCurrentPos), so after any move those fields describe the piece that moved last.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Moves triangle55_5 while a drag is under way. The three branches differ only in how the new
    ''' Location is built: either from the pointer on both axes, or from the pointer on one axis and
    ''' the piece's own position plus one on the other.
    ''' </summary>
    Private Sub triangle55_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_5.MouseMoveEvent
        ' This runs on every move event over the piece, before any button test. Passing the
        ' pointer over triangle55_5 therefore lifts it above its siblings in z-order even when
        ' nothing is being dragged.
        triangle55_5.BringToFront()
        ' The test is for equality, so only a report of exactly 1 passes. Under the ActiveX mouse
        ' convention, where 1 is the left button and held buttons add up, pressing a second button
        ' at the same time gives a different value and leaves the piece where it is.
        If e.button = 1 Then
            ' This handler only reads _mouseDown and never sets or clears it. A held button is not
            ' enough on its own; the shared flag must also be True.
            If _mouseDown = True Then
                ' The top edge is tested before the left edge. At the corner where both hold, only
                ' Y is nudged and X still follows the pointer. The test uses <=, so a piece
                ' exactly one pixel below Panel1's top, or anywhere above it, takes this branch.
                If triangle55_5.Top <= 1 Then
                    ' MousePosition is the pointer in screen coordinates, and PointToClient turns
                    ' it into Panel1 client coordinates. For example, if Panel1's client area
                    ' starts at screen point (200, 150) and the pointer is at (260, 190),
                    ' MouseNewPos becomes (60, 40).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is one more than the piece's current Top. For example, with Top = 0, the
                    ' piece goes to Y = 1 while X jumps to the pointer's X. Each further event in
                    ' this branch adds another pixel.
                    formNewPos.Y = triangle55_5.Top + 1
                    ' Location is set from the whole formNewPos value in one assignment, so X and
                    ' Y change together in a single move.
                    triangle55_5.Location = formNewPos
                    ' formPos keeps the position just given to the piece, and MouseCurrentPos
                    ' keeps the pointer point read for it. Every handler here overwrites these
                    ' same two fields in each branch.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top-edge rule for X. A Left of 1 becomes 2, and Y
                    ' follows the pointer.
                    formNewPos.X = triangle55_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Away from both edges, Location takes the pointer point exactly as it is. No
                    ' offset is kept for where on the piece the drag began.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch forces a repaint. Refresh invalidates the form and its
                    ' child controls and repaints them at once, while the edge branches leave
                    ' repainting to the normal paint cycle.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle55_6 with the same three branches as triangle55_5, but every test and nudge
    ''' uses triangle55_6's own Top and Left.
    ''' </summary>
    Private Sub triangle55_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_6.MouseMoveEvent
        triangle55_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Worked trace of the top rule: starting from Top = -2, successive events give Y =
                ' -1, 0, 1 and then 2. At 2 the test fails and the piece follows the pointer on
                ' both axes again, so a piece above the edge needs several move events to climb
                ' back.
                If triangle55_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y ignores the pointer. While this branch applies, the mouse cannot
                    ' pull the piece up or down; only the one-pixel step changes Y.
                    formNewPos.Y = triangle55_6.Top + 1
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' If the pointer itself is at a Y of 1 or less, this branch puts the piece
                    ' there, and the next event returns to the top branch. For example, with the
                    ' pointer held at Y = -10, the piece goes to -10. Later events step it to -9,
                    ' -8 and so on until Top reaches 2, and then this branch puts it back at -10.
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as triangle55_5, applied to triangle56_1. It writes the same shared fields;
    ''' its edge nudges build on its own Top or Left.
    ''' </summary>
    Private Sub triangle56_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_1.MouseMoveEvent
        triangle56_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top and Left are read before the move. The branch is therefore chosen from where
                ' the previous event left the piece, not from where the pointer is now.
                If triangle56_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_1.Top + 1
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example of the left rule: Top = 40, Left = 0 and the pointer at (-8, 75)
                    ' give a Location of (1, 75). The pointer's X of -8 is not used for the piece.
                    formNewPos.X = triangle56_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_2.MouseMoveEvent
        ' The BringToFront call here and in every sibling handler reorders the pieces. When two
        ' triangles overlap, the one that last received a move event is drawn on top.
        triangle56_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top and Left are relative to the piece's parent control, so the limit of 1 is
                ' measured in that parent's client coordinates.
                If triangle56_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_2.Top + 1
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The pointer point is copied into formNewPos one field at a time, so after
                    ' these two lines formNewPos equals MouseNewPos.
                    triangle56_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_3.MouseMoveEvent
        triangle56_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Corner case: with Top = 1 and Left = 1, the piece goes to (pointer X, 2). If the
                ' pointer's X is 1 or less, the next event sees Top = 2, takes the left branch and
                ' sets X to Left + 1.
                If triangle56_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_3.Top + 1
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle56_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_4.MouseMoveEvent
        triangle56_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Only the low side of each axis is tested. A large pointer X or Y is copied
                ' straight into Location, so nothing here stops the piece going past Panel1's
                ' right or bottom edge.
                If triangle56_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_4.Top + 1
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' sender is never consulted. The Handles clause binds this handler to one piece, and the body
    ''' names that piece directly, so every reference must be changed if the code is copied for
    ''' another piece.
    ''' </summary>
    Private Sub triangle56_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_5.MouseMoveEvent
        triangle56_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle56_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_5.Top + 1
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as triangle55_5, applied to triangle56_6. Its edge branches add one to its
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle56_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle56_6.MouseMoveEvent
        triangle56_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' In this branch X comes straight from the pointer with no check of its own, so
                ' the piece can reach a Left of 1 or less here. The left rule is applied only on a
                ' later event, once Top is above 1.
                If triangle56_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle56_6.Top + 1
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle56_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle56_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle56_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' All handlers use formNewPos as shared scratch space. Every branch overwrites both X and Y
    ''' before setting Location, so values left by another piece's handler never reach this piece.
    ''' </summary>
    Private Sub triangle57_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_1.MouseMoveEvent
        triangle57_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle57_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_1.Top + 1
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_2.MouseMoveEvent
        triangle57_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle57_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_2.Top + 1
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_2.Left <= 1 Then
                    ' In the left branch the pointer's X is read but only stored in
                    ' MouseCurrentPos. The piece's X comes from Left + 1.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_3.MouseMoveEvent
        triangle57_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Left trace: with Top = 30 and Left = -1, the first event gives X = 0, the second
                ' X = 1 and the third X = 2. After that the pointer's X applies again.
                If triangle57_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_3.Top + 1
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_4.MouseMoveEvent
        triangle57_4.BringToFront()
        If e.button = 1 Then
            ' The button check runs first, but both conditions must hold. If either fails, the
            ' handler does nothing beyond the earlier BringToFront.
            If _mouseDown = True Then
                If triangle57_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_4.Top + 1
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' During a drag this Refresh runs on every qualifying move event, so the whole
                    ' form repaints as often as move events arrive.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle57_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_5.MouseMoveEvent
        triangle57_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle57_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top and Left are integer pixel values, so each step is exactly one pixel and
                    ' nothing carries over between events.
                    formNewPos.Y = triangle57_5.Top + 1
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Assigning Location sets Left and Top together, and those are the values the
                    ' next event's edge tests read.
                    triangle57_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as triangle55_5, applied to triangle57_6. Its edge branches add one to its
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle57_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle57_6.MouseMoveEvent
        triangle57_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Negative Top values also pass this test. A piece far above Panel1 is walked back
                ' one pixel per event rather than moved to the edge at once.
                If triangle57_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle57_6.Top + 1
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle57_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle57_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle57_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' No other code calls this handler. Its Handles clause binds it to triangle58_1's
    ''' MouseMoveEvent, so renaming the control means updating both the clause and every
    ''' triangle58_1 reference in the body.
    ''' </summary>
    Private Sub triangle58_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_1.MouseMoveEvent
        triangle58_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle58_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_1.Top + 1
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle58_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_2.MouseMoveEvent
        triangle58_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle58_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because Y takes Top + 1 rather than a fixed value, a far-off piece is not
                    ' clamped immediately. From Top = -20 it takes 22 events to reach 2.
                    formNewPos.Y = triangle58_2.Top + 1
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle58_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_3.MouseMoveEvent
        triangle58_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle58_3.Top <= 1 Then
                    ' The pointer reading is taken relative to Panel1, while Location is relative
                    ' to the piece's parent. The two agree only when that parent is Panel1 or
                    ' shares its origin.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_3.Top + 1
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle58_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_4.MouseMoveEvent
        triangle58_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle58_4.Top <= 1 Then
                    ' While the top rule applies, MouseCurrentPos still records the full pointer
                    ' point, including a Y the piece did not take. After this branch, formPos and
                    ' MouseCurrentPos can therefore differ in Y.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_4.Top + 1
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Its branches and shared-field writes match triangle55_5's exactly. Because each handler
    ''' holds its own copy, a change to the drag rule must be made in every handler separately.
    ''' </summary>
    Private Sub triangle58_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_5.MouseMoveEvent
        triangle58_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle58_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle58_5.Top + 1
                    triangle58_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle58_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
