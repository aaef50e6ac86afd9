' Drags triangle pieces around Panel1 while the mouse button reported as 1 is held and the shared
' _mouseDown flag is True. Each handler works the same way. It raises its piece to the front,
' converts the cursor's screen position into Panel1 client coordinates and puts the piece's
' top-left corner there. A piece at or past the top or left edge instead steps one pixel inward on
' that axis for each event, while its other axis follows the cursor. All handlers write the same
' form-level values formNewPos, formPos and MouseCurrentPos, so those always describe whichever
' piece moved last.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles moves over triangle52_4 only. The sender argument is never read; the piece is named
    ''' directly in every statement, so a copy of this handler for another piece must rename each
    ''' reference.
    ''' </summary>
    Private Sub triangle52_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_4.MouseMoveEvent
        ' This runs before the button test, so merely passing the cursor over the piece raises it
        ' above its siblings, even when no drag is under way.
        triangle52_4.BringToFront()
        ' e.button must equal the integer 1 exactly. Any other value leaves the piece where it is,
        ' apart from the raise above.
        If e.button = 1 Then
            ' This is the second gate: with _mouseDown False the event does nothing beyond
            ' BringToFront.
            If _mouseDown = True Then
                ' The top test runs before the left test. A piece past both edges therefore gets
                ' only the vertical nudge in this event, and its X follows the mouse. The <= with
                ' the +1 means a piece within one pixel of Panel1's top already counts as at the edge.
                If triangle52_4.Top <= 1 Then
                    ' MousePosition is the cursor in screen coordinates, and PointToClient turns
                    ' it into Panel1's client coordinates, the frame the new Location is written
                    ' in.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is not a local. Each branch writes both X and Y before assigning
                    ' Location, so no coordinate left from an earlier drag of another piece
                    ' survives into this one.
                    formNewPos.X = MouseNewPos.X
                    ' This adds 1 to this piece's own Top. Example: the piece at (120, 0)
                    ' with the mouse at (300, 0) gives (300, 1). Each further move event while
                    ' the top test holds adds one more pixel.
                    formNewPos.Y = triangle52_4.Top + 1
                    ' Location takes one Point, so the control moves in a single step rather than
                    ' once for Left and again for Top.
                    triangle52_4.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by every piece's handler, so after
                    ' this line they describe triangle52_4 until another piece moves.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Mirror of the top nudge: X steps one past the piece's own Left while Y
                    ' follows the mouse. Example: a Left of 1 becomes 2, and the mouse Y
                    ' is used unchanged.
                    formNewPos.X = triangle52_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free drag: neither edge test held, so Top and Left are both at least 2 here.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' No grab offset is subtracted, so the piece's top-left corner, not the point
                    ' where it was grabbed, jumps to the cursor. Example: a cursor at Panel1 (250,
                    ' 90) puts the corner at (250, 90).
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the form and its children at once. The edge
                    ' branches rely on the Location change alone.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as triangle52_4_MouseMoveEvent, applied to triangle52_5. It writes the same
    ''' shared fields; its nudge continues from its own Top or Left.
    ''' </summary>
    Private Sub triangle52_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_5.MouseMoveEvent
        triangle52_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Worked sequence: from Top 0 the piece goes to 1, then to 2, over two events. At
                ' 2 this test fails, and the next event jumps the piece to the cursor's Y.
                If triangle52_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The piece's Top, not the cursor's Y, feeds this line, so while this branch
                    ' runs, vertical mouse motion does not move the piece beyond the one-pixel
                    ' step.
                    formNewPos.Y = triangle52_5.Top + 1
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle52_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the Location change so the moved piece is drawn at its
                    ' new place before the next event.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the handlers above, bound to triangle52_6 and writing the same shared
    ''' values.
    ''' </summary>
    Private Sub triangle52_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_6.MouseMoveEvent
        triangle52_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece above the panel, say at Top -5, needs seven move events (-5 up to 2)
                ' before it follows the cursor freely again, since each pass adds only one pixel.
                If triangle52_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_6.Top + 1
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle52_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left works the same way: Left -3 steps to -2 while Y tracks the cursor, and
                    ' five events bring it to 2.
                    formNewPos.X = triangle52_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is reached only after both edge tests fail for triangle52_6.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle53_1.
    ''' </summary>
    Private Sub triangle53_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_1.MouseMoveEvent
        triangle53_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle53_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only the X of the converted cursor point is kept in this branch; Y comes
                    ' from the piece itself on the next line.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_1.Top + 1
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_1.Location = formNewPos
                    ' formPos takes the placed location, with X from the piece's own Left plus
                    ' one, not the cursor's X.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle53_2.
    ''' </summary>
    Private Sub triangle53_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_2.MouseMoveEvent
        triangle53_2.BringToFront()
        If e.button = 1 Then
            ' _mouseDown is compared with True explicitly, which gives the same result as testing
            ' the Boolean directly.
            If _mouseDown = True Then
                If triangle53_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_2.Top + 1
                    ' The piece's Location changes, but no repaint follows in this branch.
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle53_3.
    ''' </summary>
    Private Sub triangle53_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_3.MouseMoveEvent
        triangle53_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The top test wins over the left test. Example: with the piece at (0, 0) and the
                ' cursor at (10, 10), the result is (10, 1), and the left edge is ignored for that
                ' event.
                If triangle53_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_3.Top + 1
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle53_4.
    ''' </summary>
    Private Sub triangle53_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_4.MouseMoveEvent
        triangle53_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle53_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_4.Top + 1
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos takes the cursor point, not the placed location, so in an
                    ' edge branch it can differ from formPos on the nudged axis.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle53_5.
    ''' </summary>
    Private Sub triangle53_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_5.MouseMoveEvent
        triangle53_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle53_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_5.Top + 1
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_5.Left <= 1 Then
                    ' The cursor is read here as well, but only its Y reaches the piece on this
                    ' path.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle53_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' After a free move the whole form redraws, not just triangle53_5.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle53_6.
    ''' </summary>
    Private Sub triangle53_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle53_6.MouseMoveEvent
        triangle53_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle53_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle53_6.Top + 1
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle53_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: a piece at (1, 40) with the cursor at (80, 120) lands at (2, 120).
                    ' The next event fails both edge tests and jumps to the cursor's X.
                    formNewPos.X = triangle53_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle53_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle54_1.
    ''' </summary>
    Private Sub triangle54_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_1.MouseMoveEvent
        triangle54_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The value 1 is the threshold: Top 1 still counts as the edge, while Top 2 lets
                ' the piece drag freely.
                If triangle54_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_1.Top + 1
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_1.Location = formNewPos
                    ' formPos ends up equal to the cursor point here, because both coordinates
                    ' were copied from MouseNewPos.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle54_2.
    ''' </summary>
    Private Sub triangle54_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_2.MouseMoveEvent
        ' Raising the piece on every move keeps the dragged piece drawn above any piece it passes
        ' over.
        triangle54_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle54_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_2.Top + 1
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step starts from this piece's own Left, so two pieces at the edge each
                    ' advance from their own positions.
                    formNewPos.X = triangle54_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle54_3.
    ''' </summary>
    Private Sub triangle54_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_3.MouseMoveEvent
        triangle54_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Only Top and Left are checked, so a piece dragged past the right or bottom of
                ' Panel1 follows the cursor with no nudge.
                If triangle54_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_3.Top + 1
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle54_4.
    ''' </summary>
    Private Sub triangle54_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_4.MouseMoveEvent
        triangle54_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle54_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event moves the piece one pixel at most on this axis, however far the
                    ' cursor moved.
                    formNewPos.Y = triangle54_4.Top + 1
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle54_5.
    ''' </summary>
    Private Sub triangle54_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_5.MouseMoveEvent
        triangle54_5.BringToFront()
        If e.button = 1 Then
            ' With _mouseDown False but the button still reported, the piece is raised but not
            ' moved.
            If _mouseDown = True Then
                If triangle54_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_5.Top + 1
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is reached only in the free branch, after both coordinates were
                    ' taken from the cursor.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle54_6.
    ''' </summary>
    Private Sub triangle54_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle54_6.MouseMoveEvent
        triangle54_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle54_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle54_6.Top + 1
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle54_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle54_6.Left + 1
                    ' Y is copied from the cursor unchanged, so the piece can move any distance
                    ' vertically while it steps along the left edge.
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle54_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle55_1.
    ''' </summary>
    Private Sub triangle55_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_1.MouseMoveEvent
        triangle55_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle55_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top 1 becomes 2, and the next event takes the free branch.
                    formNewPos.Y = triangle55_1.Top + 1
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle55_2.
    ''' </summary>
    Private Sub triangle55_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_2.MouseMoveEvent
        triangle55_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle55_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_2.Top + 1
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    ' Writing the shared values here means any code reading MouseCurrentPos sees
                    ' triangle55_2's last cursor point until another piece moves.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle55_3.
    ''' </summary>
    Private Sub triangle55_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_3.MouseMoveEvent
        triangle55_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle55_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_3.Top + 1
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules, bound to triangle55_4, the last piece these handlers cover.
    ''' </summary>
    Private Sub triangle55_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle55_4.MouseMoveEvent
        triangle55_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle55_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle55_4.Top + 1
                    triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle55_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle55_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle55_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every handler above, the form redraws only after a free move.
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
