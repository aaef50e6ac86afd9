' Drag handlers for nineteen transparent picture pieces, triangle36_5 through triangle39_5, each
' running the same steps on the AxTransPicture control's MouseMoveEvent. Every handler first
' raises its piece in the z-order. Then, only while the event reports button value 1 and the
' shared _mouseDown flag is True, it reads the cursor, converts it to Panel1 client coordinates
' and moves the piece there. When the piece's Top is 1 or less, Y is instead stepped one pixel
' down from the current Top; otherwise, when Left is 1 or less, X is stepped one pixel right. All
' handlers write the same shared fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so
' these hold the values of whichever piece moved last.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves triangle36_5 to follow the cursor while it is dragged with the left button. The new
    ''' Location comes straight from the cursor, except that a piece whose Top, or failing that
    ''' whose Left, is 1 or less has that one coordinate stepped a pixel away from the edge instead.
    ''' </summary>
    Private Sub triangle36_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_5.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        ' Called before any button test, so merely passing the cursor over the piece with no
        ' button held still raises it above the controls it overlaps.
        Me.triangle36_5.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            ' Both this flag and a button value of 1 are needed; if either is missing the handler
            ' ends after raising the piece and leaves every shared field untouched.
            If _mouseDown Then
                ' The threshold is Panel1's top edge plus one pixel, and the piece's Top,
                ' measured in Panel1, is compared against it as it stands.
                If (Me.triangle36_5.Top <= 1) Then
                    ' Control.MousePosition gives the cursor in screen coordinates, converted here
                    ' to Panel1's. It is read fresh rather than taken from e.
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not come from the cursor here. It is the piece's own Top plus
                    ' one. For example, the piece at (280, 0) with the cursor at (300, 0)
                    ' gives a new location of (300, 1). While this branch keeps firing, Y climbs
                    ' one pixel per event whatever the cursor does vertically.
                    formNewPos.Y = Me.triangle36_5.Top + 1
                    ' Location is measured in the client area of the piece's parent, while
                    ' MouseNewPos is in Panel1's client area; the two agree when Panel1 is that
                    ' parent.
                    Me.triangle36_5.Location = formNewPos
                    ' formPos and MouseCurrentPos are written by every handler in this class, so
                    ' after this line they describe triangle36_5 until another piece moves.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle36_5.Left <= 1) Then
                    ' Reached only when Top is above 1, so a piece in the corner at (0, 0) takes
                    ' the top branch instead: with the cursor at (0, 50) it goes to (0, 1), then
                    ' to (cursor X, 2), and only once Top exceeds 1 can this branch step X.
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' This mirrors the top branch: X is the piece's own Left plus one, and Y
                    ' follows the cursor. For example, the piece at (1, 90) with the cursor at
                    ' (0, 200) gives (2, 200).
                    formNewPos.X = Me.triangle36_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle36_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Neither edge test matched, so both coordinates follow the cursor with no
                    ' clamping; a cursor left of or above Panel1 gives negative values here, which
                    ' the edge branches then work back up from on later events.
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The piece's top-left corner lands on the cursor itself rather than keeping
                    ' the offset at which it was grabbed. For example, a piece at (100, 100)
                    ' grabbed ten pixels in from each side has the cursor at (110, 110), and the
                    ' first move jumps it to (110, 110).
                    Me.triangle36_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch calls Refresh, which invalidates the form and redraws it
                    ' and its child controls at once; the edge branches leave repainting to the
                    ' Location change alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle36_6, with the same button gating, edge tests, one-pixel steps and
    ''' shared-field writes as the triangle36_5 handler.
    ''' </summary>
    Private Sub triangle36_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle36_6.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle36_6.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' The test is inclusive and also catches negative values: a piece carried to Top =
                ' -15 by the free branch comes here on the next event and then descends one pixel
                ' per event, -14, -13 and so on.
                If (Me.triangle36_6.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle36_6.Top + 1
                    Me.triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle36_6.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' The same stepping from the left edge: a Left of -8 becomes -7 on this event
                    ' and -6 on the next, while the cursor's X is ignored until Left passes 1,
                    ' provided Top stays above 1 throughout.
                    formNewPos.X = Me.triangle36_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle36_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The screen is redrawn right away only when the piece moves freely; a run of
                    ' edge nudges produces no Refresh call.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same logic as triangle36_5. In the edge branches, the clamped coordinate comes from the
    ''' piece's own Top or Left.
    ''' </summary>
    Private Sub triangle37_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_1.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle37_1.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' If a free move leaves the piece with both Top and Left at 1 or less, this test
                ' wins, so the left-edge branch does not run for that piece until Top has been
                ' stepped past 1.
                If (Me.triangle37_1.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top + 1 reads the Top as it stands before this event's assignment, so each
                    ' event moves the piece down by exactly one pixel no matter how far the cursor
                    ' has travelled since the last one.
                    formNewPos.Y = Me.triangle37_1.Top + 1
                    Me.triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle37_1.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' Left + 1 likewise starts from the current Left, so a piece at Left = 0
                    ' reaches 2 after two events and then stops matching this branch.
                    formNewPos.X = Me.triangle37_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle37_2. It shares formNewPos and MouseNewPos with all the other
    ''' handlers, and each branch below sets both X and Y of formNewPos before using it, so no
    ''' coordinate carries over from another piece.
    ''' </summary>
    Private Sub triangle37_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_2.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle37_2.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle37_2.Top <= 1) Then
                    ' The cursor is read in every branch, including the edge ones where only one
                    ' of its coordinates reaches the Location, so whenever the piece moves
                    ' MouseCurrentPos ends up holding the full cursor position.
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle37_2.Top + 1
                    Me.triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle37_2.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = Me.triangle37_2.Left + 1
                    ' Y follows the cursor freely here, so the piece can slide along the whole
                    ' left edge while X is being stepped.
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle37_3. A button value other than 1, or _mouseDown being False,
    ''' leaves the piece unmoved; only the raise in z-order still happens.
    ''' </summary>
    Private Sub triangle37_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_3.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle37_3.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle37_3.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle37_3.Top + 1
                    Me.triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle37_3.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' For example, the piece at (1, 40) with the cursor at (-30, 120) moves to (2,
                    ' 120): the negative cursor X is discarded and the stepped Left used instead.
                    formNewPos.X = Me.triangle37_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Setting Location moves the piece in one step, with both coordinates applied
                    ' together rather than Left and Top one after the other.
                    Me.triangle37_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle37_4. Only the top and left edges are tested, so nothing in it
    ''' stops the cursor from carrying the piece past Panel1's right or bottom edge.
    ''' </summary>
    Private Sub triangle37_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_4.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle37_4.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle37_4.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With Top at 1 or below, Y is stepped from the piece while X follows the
                    ' cursor, so the piece slides horizontally along the top edge as it creeps
                    ' down.
                    formNewPos.Y = Me.triangle37_4.Top + 1
                    Me.triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle37_4.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = Me.triangle37_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos holds Panel1 client coordinates, not screen coordinates,
                    ' because it copies the converted value rather than Control.MousePosition.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle37_5, following the same steps as the triangle36_5 handler.
    ''' </summary>
    Private Sub triangle37_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_5.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle37_5.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' Top = 1 still matches and is stepped to 2; the next event sees Top = 2 and falls
                ' through, so the nudge stops at Top = 2 unless a free move brings the piece back
                ' to 1 or less.
                If (Me.triangle37_5.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle37_5.Top + 1
                    Me.triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle37_5.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = Me.triangle37_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come from the same fresh cursor reading, so a diagonal
                    ' cursor movement moves the piece diagonally in a single step.
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle37_6. Every move event it receives raises the piece, so the piece
    ''' under the cursor is drawn over the siblings it overlaps.
    ''' </summary>
    Private Sub triangle37_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle37_6.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle37_6.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle37_6.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, with the piece at (60, -3) and the cursor at (75, 40), the new
                    ' Location is (75, -2).
                    formNewPos.Y = Me.triangle37_6.Top + 1
                    Me.triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle37_6.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' Reached only while Top is above 1; the stepped X and the cursor's Y together
                    ' make the new Location.
                    formNewPos.X = Me.triangle37_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle37_6.Location = formNewPos
                    formPos = formNewPos
                    ' The value kept is the converted Panel1 point, so code reading
                    ' MouseCurrentPos gets the same coordinate space as formPos.
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle38_1, identical in its branching to the triangle36_5 handler.
    ''' </summary>
    Private Sub triangle38_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_1.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle38_1.BringToFront()
        ' The button is compared with the number 1 exactly; any other value skips the whole move.
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle38_1.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is a fixed one pixel, so a piece that is far above the edge needs
                    ' one move event per pixel to come back to Top = 2.
                    formNewPos.Y = Me.triangle38_1.Top + 1
                    Me.triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle38_1.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = Me.triangle38_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A cursor still outside Panel1 gives a negative Y here as well, which sends
                    ' the next event into the top branch.
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same logic as triangle36_5. The threshold tests compare the piece's Top and Left with
    ''' Panel1's top and left edges plus one.
    ''' </summary>
    Private Sub triangle38_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_2.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        ' Raised before the checks, so a hover alone changes the stacking order of overlapping
        ' pieces.
        Me.triangle38_2.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' Both edge tests use the same bound of 1, so Top or Left of 0 or 1 count as at
                ' the edge and 2 or more do not.
                If (Me.triangle38_2.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle38_2.Top + 1
                    Me.triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle38_2.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' For example, at (0, 300) with the cursor at (50, 310), the result is (1,
                    ' 310); the next event, with Left now 1, gives (2, Y).
                    formNewPos.X = Me.triangle38_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs after the shared fields are updated, so anything drawn during
                    ' the repaint already sees this piece's new position.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle38_3, with the same steps as the triangle36_5 handler.
    ''' </summary>
    Private Sub triangle38_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_3.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle38_3.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' Top is tested before Left, which decides the corner case in favour of stepping
                ' Y.
                If (Me.triangle38_3.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle38_3.Top + 1
                    Me.triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle38_3.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' The new X depends only on the piece, never on the cursor, until this branch
                    ' stops matching.
                    formNewPos.X = Me.triangle38_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free branch repaints at once; while the piece is being stepped off
                    ' an edge, this line is not reached.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle38_4, moving only when the button value is 1 and _mouseDown is
    ''' True.
    ''' </summary>
    Private Sub triangle38_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_4.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle38_4.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle38_4.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' After this step the next event compares the new Top, so the check and the
                    ' step together keep the piece from staying at 1 or less for more than two
                    ' events while it sits at the top edge.
                    formNewPos.Y = Me.triangle38_4.Top + 1
                    Me.triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle38_4.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = Me.triangle38_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The piece's Top is set to the cursor's Y directly, so moving the cursor
                    ' above Panel1 can place the piece above it, at a negative Top.
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same logic as triangle36_5. Its edge nudges build on its own Top and Left.
    ''' </summary>
    Private Sub triangle38_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_5.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        ' Called on every move event before any other step, whether or not a drag is under way.
        Me.triangle38_5.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' Like the other handlers, this branch keeps X on the cursor while Y is stepped.
                If (Me.triangle38_5.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle38_5.Top + 1
                    Me.triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle38_5.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' A Left of 1 becomes 2, after which this branch no longer applies and X
                    ' follows the cursor again.
                    formNewPos.X = Me.triangle38_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle38_6, with the same gating and edge handling as the triangle36_5
    ''' handler.
    ''' </summary>
    Private Sub triangle38_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle38_6.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle38_6.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle38_6.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is stepped from the piece, not the cursor, so in this branch MouseNewPos
                    ' and the piece's Location differ in Y.
                    formNewPos.Y = Me.triangle38_6.Top + 1
                    Me.triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle38_6.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' With the piece at (-4, 70) and the cursor at (-20, 90), the new Location is
                    ' (-3, 90).
                    formNewPos.X = Me.triangle38_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle38_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form is redrawn at once after each free move, so the piece is shown at
                    ' the cursor before the next event is handled.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle39_1, moving the piece only while the button value is 1 and
    ''' _mouseDown is True.
    ''' </summary>
    Private Sub triangle39_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_1.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle39_1.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle39_1.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' X is taken from the cursor even though the piece is at the top edge, so it
                    ' can reach negative values here too.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle39_1.Top + 1
                    Me.triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle39_1.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' Left + 1 uses the Left left by the previous event, so consecutive events
                    ' give Left, Left + 1, Left + 2 until it exceeds 1.
                    formNewPos.X = Me.triangle39_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint covers only the free move; after an edge step the change shows
                    ' through the Location update alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle39_2, following the same steps as the triangle36_5 handler.
    ''' </summary>
    Private Sub triangle39_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_2.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle39_2.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' A Top of exactly 1 still counts as at the edge, so the step runs once more and
                ' leaves the piece at Top = 2.
                If (Me.triangle39_2.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle39_2.Top + 1
                    Me.triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle39_2.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = Me.triangle39_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos takes the full cursor point even though only its Y went into
                    ' the Location.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle39_3, with the same edge tests and one-pixel steps as the
    ''' triangle36_5 handler.
    ''' </summary>
    Private Sub triangle39_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_3.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle39_3.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle39_3.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For example, at (200, 1) with the cursor at (230, -10), the result is (230,
                    ' 2): the cursor's negative Y is ignored.
                    formNewPos.Y = Me.triangle39_3.Top + 1
                    Me.triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle39_3.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = Me.triangle39_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' Both coordinates follow the cursor here, so this is the only branch in which
                    ' the piece can move up or left.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle39_4. Nothing is changed beyond the z-order unless both the button
    ''' value is 1 and _mouseDown is True.
    ''' </summary>
    Private Sub triangle39_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_4.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle39_4.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                If (Me.triangle39_4.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event adds one to the current Top regardless of how many pixels the
                    ' cursor moved, so the speed off the edge is one pixel per event.
                    formNewPos.Y = Me.triangle39_4.Top + 1
                    Me.triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle39_4.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' Reached only when Top is above 1; with Top also at 1 or less the top branch
                    ' would have run instead.
                    formNewPos.X = Me.triangle39_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle39_5, with the same steps as the triangle36_5 handler.
    ''' </summary>
    Private Sub triangle39_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_5.MouseMoveEvent
        Dim MOUSEMOVE As New System.Drawing.Point
        Me.triangle39_5.BringToFront()
        If (e.button = 1) Then 'bouton gauche
            If _mouseDown Then
                ' The piece's Top is read before it is changed, so the test and the step below
                ' both see the position left by the previous event.
                If (Me.triangle39_5.Top <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = Me.triangle39_5.Top + 1
                    Me.triangle39_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf (Me.triangle39_5.Left <= 1) Then
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    ' For example, at (1, 15) with the cursor at (40, 60), the new Location is (2,
                    ' 60).
                    formNewPos.X = Me.triangle39_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Me.Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    Me.triangle39_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form and its children immediately, showing the piece at its new
                    ' cursor-based position.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
End Class
