' Moves AxTransPicture pieces around Panel1 while the left button is held, with one MouseMoveEvent
' handler per piece and the same three rules in each. Every handler first raises its piece to the
' front, then acts only when e.button is 1 and the form-level _mouseDown flag is True. A piece
' whose Top is at most 1 is lowered one pixel per event while X follows the pointer. Otherwise a
' piece whose Left is at most 1 is moved right one pixel per event while Y follows the pointer.
' Otherwise the piece's top-left corner goes to the pointer and the form is repainted. All
' handlers write into the shared fields formNewPos, formPos and MouseCurrentPos, so those fields
' reflect whichever piece moved last.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Bound through Handles, which requires triangle39_6 to be a WithEvents field of the form. The
    ''' handler runs on every pointer move the control reports, whether or not a button is down.
    ''' </summary>
    Private Sub triangle39_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_6.MouseMoveEvent
        ' Called before any button test, so even hovering lifts this piece above overlapping
        ' siblings, and during a drag the moving piece stays drawn over the others.
        triangle39_6.BringToFront()
        ' Button uses the ActiveX mouse convention in which 1 means the left button alone. Because
        ' this is an equality test, holding left and right together (3) does not move the piece.
        If e.button = 1 Then
            ' _mouseDown is form-level state set outside these handlers. When it is False the
            ' handler ends after raising the piece and leaves Location unchanged.
            If _mouseDown Then
                ' The top test comes first, so a piece near both the top and the left edge takes
                ' the top branch. The piece's Top is compared with Panel1's top edge
                ' plus one pixel.
                If triangle39_6.Top <= 1 Then
                    ' MousePosition is in screen pixels, and PointToClient makes it relative to
                    ' Panel1's client area. If that area's origin is at screen (100, 150), a
                    ' pointer at (600, 400) becomes (500, 250).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows from the piece's own Top. If the piece is at (250, 0), successive
                    ' events here give Y = 1, 2, and so on, while X tracks the pointer.
                    formNewPos.Y = triangle39_6.Top + 1
                    ' Location takes a Point structure by value, so formNewPos can be reused on
                    ' the next event without moving this piece again. Location is measured in the
                    ' piece's parent, so it matches the pointer only when that parent is Panel1.
                    triangle39_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are written in every branch of every handler
                    ' here. After any move they hold the last location set and the pointer reading
                    ' behind it, whichever piece that was.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle39_6.Left <= 1 Then
                    ' This branch is reached only when Top is 2 or more, so a piece in the
                    ' top-left corner is handled first by the top rule and only later by this one.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Mirror of the top case. With the piece at (0, 300), X becomes 1, 2, and
                    ' so on, while Y tracks the pointer.
                    formNewPos.X = triangle39_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Control.MousePosition, converted to Panel1's coordinates, goes into Location
                    ' with no offset for where the piece was grabbed.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle39_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free-move branch repaints the whole form; the two edge branches
                    ' move the piece without calling Refresh.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same three rules as the triangle39_6 handler to triangle40_1. It differs only in
    ''' repainting before the free move as well as after it.
    ''' </summary>
    Private Sub triangle40_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_1.MouseMoveEvent
        triangle40_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle40_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Worked creep: a piece left at Top = -3 goes to -2, -1, 0, 1 and then 2 over
                    ' five move events, whatever the pointer does vertically. At 2 this branch
                    ' stops matching.
                    formNewPos.Y = triangle40_1.Top + 1
                    triangle40_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left is read from the piece, not the pointer, so horizontal pointer motion
                    ' has no effect here. Each event adds one pixel until Left reaches 2.
                    formNewPos.X = triangle40_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Repaints before Location changes and again after, so each free move of this
                    ' piece costs two full-form refreshes where the other handlers use one.
                    Me.Refresh()
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_2 by the same rules. The control is referred to by name, so this handler
    ''' moves only that piece.
    ''' </summary>
    Private Sub triangle40_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_2.MouseMoveEvent
        triangle40_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Corner case: a piece at (0, 0) matches this test first. One event gives Y = 1
                ' and the next gives Y = 2; only on the third event can control reach the
                ' left-edge test or the free branch.
                If triangle40_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_2.Top + 1
                    triangle40_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With the piece at (1, 200) and the pointer converted to (40, 260), the new
                    ' location is (2, 260). The next event then falls through to the free branch.
                    formNewPos.X = triangle40_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh invalidates the form and its children and redraws them at once, so
                    ' the new position shows before the handler returns.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_3. If the piece was pressed 20 pixels right of its Left, the first free
    ''' move shifts it 20 pixels right, putting its corner under the pointer.
    ''' </summary>
    Private Sub triangle40_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_3.MouseMoveEvent
        triangle40_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle40_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is the piece's own Top plus one, so a pointer dragged far below the edge
                    ' still lowers the piece by only one pixel in this event.
                    formNewPos.Y = triangle40_3.Top + 1
                    triangle40_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle40_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' No branch tests the right or bottom side of Panel1, so the free branch puts
                    ' the piece wherever the pointer lies, including beyond those sides.
                    triangle40_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_4, checking the top rule, then the left rule, then falling back to the free
    ''' rule.
    ''' </summary>
    Private Sub triangle40_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_4.MouseMoveEvent
        triangle40_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle40_4.Top <= 1 Then
                    ' The pointer is read here from Control.MousePosition rather than from the
                    ' event arguments, so it reflects where the pointer is when the handler runs.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_4.Top + 1
                    triangle40_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle40_4.Left + 1
                    ' Y follows the pointer exactly, so a piece sliding along the left edge tracks
                    ' vertical motion while X creeps by one pixel.
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_5 with the same branch order and field updates as the other handlers.
    ''' </summary>
    Private Sub triangle40_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_5.MouseMoveEvent
        ' The piece is raised again on each move of an ongoing drag, so the last piece touched
        ' stays uppermost.
        triangle40_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle40_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_5.Top + 1
                    triangle40_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle40_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A pointer above Panel1 gives a negative Y here, for example (300, -8). The
                    ' piece then sits at Top = -8, and from the next event the top rule lowers it
                    ' one pixel at a time.
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle40_6 by the shared rules.
    ''' </summary>
    Private Sub triangle40_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_6.MouseMoveEvent
        triangle40_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The test uses <= rather than =, so a piece at a negative Top is caught as well
                ' as one at 0 or 1.
                If triangle40_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_6.Top + 1
                    triangle40_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle40_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle40_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Location is replaced whole, so the nudged X and the pointer's Y take effect
                    ' in a single move.
                    triangle40_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle40_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_1 by the shared rules.
    ''' </summary>
    Private Sub triangle41_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_1.MouseMoveEvent
        triangle41_1.BringToFront()
        ' Any other button value, such as 2 for the right button alone, skips the move, but the
        ' piece has already been raised.
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_1.Top + 1
                    triangle41_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_1.Left + 1
                    ' Unlike X, this value tracks the pointer, which is why the pointer is
                    ' converted in the edge branch as well.
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_2 by the shared rules.
    ''' </summary>
    Private Sub triangle41_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_2.MouseMoveEvent
        triangle41_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event moves the piece by exactly one pixel in Y, however far the
                    ' pointer travelled since the last event.
                    formNewPos.Y = triangle41_2.Top + 1
                    triangle41_2.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos stores both pointer coordinates, even though only X went
                    ' into the location in this branch.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_3 by the shared rules.
    ''' </summary>
    Private Sub triangle41_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_3.MouseMoveEvent
        triangle41_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_3.Top + 1
                    triangle41_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A piece at Left = -4 reaches Left = 2 after six events, and only then can
                    ' the free branch take over.
                    formNewPos.X = triangle41_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' A free move of this piece repaints the form once, after Location and the
                    ' shared fields are set.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_4 by the shared rules.
    ''' </summary>
    Private Sub triangle41_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_4.MouseMoveEvent
        triangle41_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is read before the pointer is sampled, so which rule applies depends on
                ' where the piece was left by the previous event.
                If triangle41_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_4.Top + 1
                    triangle41_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_5 by the shared rules.
    ''' </summary>
    Private Sub triangle41_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_5.MouseMoveEvent
        triangle41_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_5.Top + 1
                    triangle41_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle41_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_5.Location = formNewPos
                    ' formPos ends up equal to the new Location, here the converted pointer
                    ' itself.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle41_6 by the shared rules.
    ''' </summary>
    Private Sub triangle41_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_6.MouseMoveEvent
        triangle41_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_6.Top + 1
                    triangle41_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle41_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The nudge is relative to the current Left, so the piece leaves the edge
                    ' after at most two events from Left = 0.
                    formNewPos.X = triangle41_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle41_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_1 by the shared rules.
    ''' </summary>
    Private Sub triangle42_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_1.MouseMoveEvent
        triangle42_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_1.Top + 1
                    triangle42_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Both coordinates come from the same converted reading, so the piece's corner
                    ' lands on the pointer in one step.
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_2 by the shared rules.
    ''' </summary>
    Private Sub triangle42_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_2.MouseMoveEvent
        triangle42_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' If the pointer stays still, the piece still moves down on each event while
                    ' this branch applies.
                    formNewPos.Y = triangle42_2.Top + 1
                    triangle42_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_3 by the shared rules.
    ''' </summary>
    Private Sub triangle42_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_3.MouseMoveEvent
        triangle42_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_3.Top + 1
                    triangle42_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Without this repaint, the free branch would rely on the control's own redraw
                    ' to show the new position.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_4 by the shared rules.
    ''' </summary>
    Private Sub triangle42_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_4.MouseMoveEvent
        triangle42_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_4.Top + 1
                    triangle42_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The pointer's X is ignored here, so dragging left against the edge cannot
                    ' push the piece below Left = 1 in this branch.
                    formNewPos.X = triangle42_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_5 by the shared rules.
    ''' </summary>
    Private Sub triangle42_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_5.MouseMoveEvent
        triangle42_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_5.Top + 1
                    triangle42_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer is converted once per event and used for both the location and
                    ' MouseCurrentPos, so the two stay consistent.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags triangle42_6, the last piece handled in this part of the form.
    ''' </summary>
    Private Sub triangle42_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_6.MouseMoveEvent
        triangle42_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_6.Top + 1
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle42_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle42_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' As in each free branch here, the piece's top-left corner goes to the pointer
                    ' with no offset.
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
End Class
