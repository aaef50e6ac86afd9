' Drags the triangle picture pieces across Panel1. Each of the nineteen pieces has its own
' MouseMove handler with the same body. On every move a handler first raises its piece in z-order.
' It then acts only when the event reports button 1 and the shared _mouseDown flag is True. Three
' cases choose the new location: a piece at Top 1 or less is nudged down one pixel, a piece at
' Left 1 or less is nudged right one pixel, and any other piece is placed with its top-left corner
' at the pointer. Every handler overwrites the same class fields MouseNewPos, formNewPos, formPos
' and MouseCurrentPos, so those fields hold the values of whichever piece moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles move events for triangle23_6. The sender argument is never read, because the body
    ''' names its control directly. A copy made for another piece must therefore rename every
    ''' triangle23_6 reference, not just the Handles clause.
    ''' </summary>
    Private Sub triangle23_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_6.MouseMoveEvent
        ' This runs before the button test, so hovering over the piece with no button held still
        ' raises it above its sibling controls on every move event.
        triangle23_6.BringToFront()
        ' The test is exact equality with 1 rather than a bit test. Any other button value ends
        ' the handler before the piece can move.
        If e.button <> 1 Then Return
        ' _mouseDown is read here but never set in this handler. While it is False, a button-1
        ' move still raises the piece but leaves its location and all four position fields
        ' unchanged.
        If _mouseDown = True Then
            Dim OT As Point
            ' The top test comes first. If the piece is at both the top and left edges, only this
            ' branch runs: Y is nudged and X follows the pointer. The comparison is inclusive with
            ' a one-pixel margin, so a Top of 1 triggers the nudge and a Top
            ' of 2 does not.
            If triangle23_6.Top <= 1 Then
                ' Control.MousePosition is the cursor's current screen position, taken when the
                ' event is handled rather than from the event arguments. PointToClient converts it
                ' to Panel1's client coordinates. Those match the piece's Location coordinates
                ' only while Panel1 is the piece's parent.
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' X follows the pointer, but Y ignores the pointer and goes one pixel past the
                ' piece's own Top. For example, with the piece at (120, 0) and the pointer at
                ' (150, 0), the piece goes to (150, 1). Each move event while the test holds
                ' adds one more pixel.
                formNewPos.X = MouseNewPos.X
                ' Top is read before it is incremented, so a negative value also takes this
                ' branch. A piece at Top = -3 moves to -2, so a piece above the panel comes back
                ' only one pixel per event.
                formNewPos.Y = triangle23_6.Top + 1
                ' Setting Location moves the control at once. Unlike the pointer-following branch,
                ' this branch calls no Refresh afterwards.
                triangle23_6.Location = formNewPos
                ' Both fields are overwritten on every branch.
                formPos = formNewPos
                ' MouseCurrentPos holds the pointer position, not the piece position. In this
                ' branch the two usually differ in Y.
                MouseCurrentPos = MouseNewPos
            ElseIf triangle23_6.Left <= 1 Then
                ' Reached only when the top test failed. Here Y follows the pointer and X goes one
                ' pixel past the piece's own Left. For example, the piece at (1, 90) and pointer (0, 200)
                ' give (2, 200).
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' Left is read before the increment, as in the top branch. A piece at Left = -10
                ' goes to -9 and stays in this branch on later events until Left reaches 2.
                formNewPos.X = triangle23_6.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle23_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                ' Neither edge test matched, so the piece is placed at the pointer's
                ' Control.MousePosition, read in Panel1 with no offset. The pointer therefore sits at
                ' the piece's top-left corner, not where it was grabbed.
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle23_6.Location = formNewPos
                ' Here formPos, formNewPos and MouseCurrentPos all end equal, because the piece
                ' was placed exactly at the pointer.
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                ' Me.Refresh repaints the form and its child controls synchronously. Only this
                ' branch calls it, so a move handled by an edge branch gets no forced repaint.
                Me.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same logic as the triangle23_6 handler, but bound to triangle24_1. Every control reference
    ''' in the body names triangle24_1, so the three placement cases read and move only this piece.
    ''' </summary>
    Private Sub triangle24_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_1.MouseMoveEvent
        triangle24_1.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            ' A piece at (0, 0) passes both edge tests, but only this top branch runs. Its X
            ' follows the pointer and only its Y is nudged.
            If triangle24_1.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle24_1.Top + 1
                triangle24_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle24_1.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' For example, a piece at (0, 50) with the pointer at (300, 80) in Panel1 moves to
                ' (1, 80). The pointer's X of 300 plays no part.
                formNewPos.X = triangle24_1.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle24_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle24_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                ' Refresh comes after all the fields are written, so the repaint shows this piece
                ' already at its new corner position.
                Me.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bound to triangle24_2 through its Handles clause. The body repeats the same three-way
    ''' placement for that control.
    ''' </summary>
    Private Sub triangle24_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_2.MouseMoveEvent
        triangle24_2.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            ' Top is tested before Left, so a piece in the top-left corner is handled as a
            ' top-edge case. Swapping the two tests would make corner pieces follow the pointer in
            ' Y instead of X.
            If triangle24_2.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle24_2.Top + 1
                triangle24_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle24_2.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle24_2.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle24_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' For example, a cursor at screen (700, 400) with Panel1's client origin at screen
                ' (200, 100) gives MouseNewPos (500, 300), and the piece's corner lands at that
                ' point.
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle24_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle24_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_3.MouseMoveEvent
        triangle24_3.BringToFront()
        ' A move that reports any button value other than 1 never moves this piece, even while
        ' _mouseDown is True.
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            ' The margin is inclusive, so Top = 1 still counts as the top edge. After one nudge to
            ' Top = 2, the next event takes the Else branch instead.
            If triangle24_3.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle24_3.Top + 1
                triangle24_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle24_3.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle24_3.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle24_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                ' No grab offset is subtracted before Location is set. On its first free move the
                ' piece jumps so that its corner sits under the pointer.
                triangle24_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle24_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_4.MouseMoveEvent
        ' BringToFront changes only the order among the piece's siblings in its parent. Of any
        ' overlapping triangles, the one hovered last draws on top.
        triangle24_4.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle24_4.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                ' Y becomes Top + 1 wherever the pointer is. A piece with Top 0 and the pointer at
                ' Y = 250 still ends at Y = 1.
                formNewPos.Y = triangle24_4.Top + 1
                triangle24_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle24_4.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle24_4.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle24_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle24_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                ' Refresh repaints the whole form, not just this piece, so each free move redraws
                ' every control on it.
                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle24_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_5.MouseMoveEvent
        triangle24_5.BringToFront()
        If e.button <> 1 Then Return
        ' The piece moves only if both guards pass: button 1 and _mouseDown True. If either fails,
        ' all four shared position fields keep their previous values.
        If _mouseDown = True Then
            Dim OT As Point
            If triangle24_5.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle24_5.Top + 1
                triangle24_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle24_5.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' Left + 1 uses the position from before this event. Two events starting at Left 0
                ' give 1 and then 2, after which the Else branch takes over.
                formNewPos.X = triangle24_5.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle24_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle24_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle24_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_6.MouseMoveEvent
        triangle24_6.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle24_6.Top <= 1 Then
                ' MouseNewPos is a class field that every triangle handler writes. After this line
                ' it holds triangle24_6's pointer reading until another piece moves.
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle24_6.Top + 1
                triangle24_6.Location = formNewPos
                ' Each branch writes formPos and then MouseCurrentPos, in the same order. The
                ' first receives the piece's new location and the second the pointer's position.
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle24_6.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle24_6.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle24_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle24_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle25_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_1.MouseMoveEvent
        triangle25_1.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle25_1.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' For example, a piece at (40, 1) with the pointer at (90, -5) in Panel1 moves to
                ' (90, 2). The negative pointer Y is ignored.
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle25_1.Top + 1
                triangle25_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle25_1.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle25_1.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle25_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                ' If the pointer lies outside Panel1, PointToClient returns negative or oversized
                ' coordinates. This branch places the piece there unchanged, with no clamping to
                ' the panel.
                triangle25_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle25_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_2.MouseMoveEvent
        triangle25_2.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            ' The edge tests look at the piece's current position, not the pointer's. A pointer at
            ' Y = 0 over a piece whose Top is 40 still takes the Else branch.
            If triangle25_2.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle25_2.Top + 1
                triangle25_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle25_2.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' For example, a piece at (-4, 60) with the pointer at (10, 120) moves to (-3,
                ' 120). X steps one pixel toward the panel while Y jumps to the pointer.
                formNewPos.X = triangle25_2.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle25_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle25_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle25_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_3.MouseMoveEvent
        triangle25_3.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            ' With Top = 2 and Left = 2, neither edge test holds. The piece goes straight to the
            ' pointer, even when the pointer is above or left of the panel.
            If triangle25_3.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle25_3.Top + 1
                triangle25_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle25_3.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle25_3.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle25_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle25_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle25_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_4.MouseMoveEvent
        triangle25_4.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle25_4.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                ' formNewPos is a shared field, but each branch assigns both its X and its Y
                ' before using it. No coordinate left over from another piece reaches this
                ' location.
                formNewPos.Y = triangle25_4.Top + 1
                triangle25_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle25_4.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle25_4.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle25_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle25_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle25_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_5.MouseMoveEvent
        triangle25_5.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle25_5.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle25_5.Top + 1
                triangle25_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle25_5.Left <= 1 Then
                ' This branch is also reached by a piece at Left 1 or less whose Top is 2 or more.
                ' It therefore covers the whole left edge except the corner.
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle25_5.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle25_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle25_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle25_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_6.MouseMoveEvent
        triangle25_6.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle25_6.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                ' For example, a piece at Top = 1 with the pointer at (75, 500) moves to (75, 2).
                formNewPos.Y = triangle25_6.Top + 1
                triangle25_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle25_6.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle25_6.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle25_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle25_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle26_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_1.MouseMoveEvent
        triangle26_1.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle26_1.Top <= 1 Then
                ' Only one branch runs per event. The pointer is therefore read once per move,
                ' even though each branch contains its own read.
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle26_1.Top + 1
                triangle26_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle26_1.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle26_1.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle26_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle26_1.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle26_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_2.MouseMoveEvent
        triangle26_2.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle26_2.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle26_2.Top + 1
                triangle26_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle26_2.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' For example, a piece at (1, 300) with the pointer at (-20, 10) moves to (2, 10).
                ' The piece rises to the pointer's Y while X only steps right.
                formNewPos.X = triangle26_2.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle26_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle26_2.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle26_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_3.MouseMoveEvent
        triangle26_3.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle26_3.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle26_3.Top + 1
                triangle26_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle26_3.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle26_3.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle26_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                ' formNewPos.Y comes straight from the pointer. A pointer below Panel1's bottom
                ' puts the piece's top edge there, and nothing limits it.
                formNewPos.Y = MouseNewPos.Y
                triangle26_3.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle26_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_4.MouseMoveEvent
        triangle26_4.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle26_4.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                ' Neither edge branch calls Refresh. While the piece sits in a top or left edge
                ' case, the form is not repainted by this handler.
                formNewPos.Y = triangle26_4.Top + 1
                triangle26_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle26_4.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle26_4.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle26_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle26_4.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                ' Refresh appears only here, so among the three cases, only a free move forces a
                ' synchronous repaint of the form.
                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle26_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_5.MouseMoveEvent
        triangle26_5.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle26_5.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                ' For example, a piece at (10, -1) with the pointer at (60, 30) moves to (60, 0).
                ' That still passes the Top test, so the next event nudges it to 1.
                formNewPos.Y = triangle26_5.Top + 1
                triangle26_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle26_5.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = triangle26_5.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle26_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle26_5.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                Me.Refresh()
            End If
        End If
    End Sub
    Private Sub triangle26_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_6.MouseMoveEvent
        ' This is the last handler in the group. Like the others, it raises triangle26_6 on every
        ' move before any button or flag check.
        triangle26_6.BringToFront()
        If e.button <> 1 Then Return
        If _mouseDown = True Then
            Dim OT As Point
            If triangle26_6.Top <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = triangle26_6.Top + 1
                triangle26_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            ElseIf triangle26_6.Left <= 1 Then
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                ' Only the piece's own Left feeds this X. The pointer's X is ignored while the
                ' left edge case holds.
                formNewPos.X = triangle26_6.Left + 1
                formNewPos.Y = MouseNewPos.Y
                triangle26_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos
            Else
                MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                formNewPos.X = MouseNewPos.X
                formNewPos.Y = MouseNewPos.Y
                triangle26_6.Location = formNewPos
                formPos = formNewPos
                MouseCurrentPos = MouseNewPos

                ' This repaint ends the free-move case. Between move events, the shared fields
                ' keep triangle26_6's positions until some other piece's handler overwrites them.
                Me.Refresh()
            End If
        End If
    End Sub
End Class
